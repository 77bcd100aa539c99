Namespace Controles

''' <summary>
''' Elément de liste (Id, texte), lié par ValueMember "Id" et DisplayMember "Valeur".
''' </summary>
Public Class IntItem

    Private _Id As Integer
    Private _Valeur As String

    Public Sub New(ByVal Id As Integer, ByVal Valeur As String)
        _Id = Id
        _Valeur = Valeur
    End Sub

    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Property Valeur As String
        Get
            Return _Valeur
        End Get
        Set(ByVal value As String)
            _Valeur = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return _Valeur
    End Function

End Class

''' <summary>
''' Couleur de ColorComboBox : Id est la valeur ARGB, Valeur son nom.
''' </summary>
Public Class ColorItem
    Inherits IntItem

    Public Sub New(ByVal Id As Integer, ByVal Valeur As String)
        MyBase.New(Id, Valeur)
    End Sub

    ''' <summary>
    ''' Trie les couleurs par nom.
    ''' </summary>
    Public Class Comparer
        Implements IComparer(Of ColorItem)

        Public Function Compare(ByVal x As ColorItem, ByVal y As ColorItem) As Integer Implements IComparer(Of ColorItem).Compare
            Return String.Compare(x.Valeur, y.Valeur, StringComparison.CurrentCultureIgnoreCase)
        End Function
    End Class

End Class

''' <summary>
''' Elément de ComboBox / ListBox dessiné avec une image de l'ImageList (-1 : aucune), décalé de
''' Retrait pixels.
''' </summary>
Public Class ImageItem

    Public Valeur As String
    Public IndexImage As Integer
    Public Retrait As Integer

    Public Sub New(ByVal Valeur As String, Optional ByVal IndexImage As Integer = -1, Optional ByVal Retrait As Integer = 0)
        Me.Valeur = Valeur
        Me.IndexImage = IndexImage
        Me.Retrait = Retrait
    End Sub

    Public Overrides Function ToString() As String
        Return Valeur
    End Function

End Class

End Namespace
