' Fills a drop-down list with the names of installed font families that offer a regular style.
' Each entry is drawn in its own typeface, or in the control's font when UtiliserPoliceControl is
' set. Items are owner-drawn at a fixed height, through either TextRenderer or Graphics.DrawString
' as UtiliserGDI selects. Wheel messages are dropped while the list is closed, so scrolling over
' the closed box leaves the selection unchanged.
Imports System.ComponentModel

Namespace Controles
    Public Class FontComboBox
        Inherits System.Windows.Forms.ComboBox

#Region "Propriétés"

        Overloads Property DoubleBuffered As Boolean
            Get
                Return MyBase.DoubleBuffered
            End Get
            Set(value As Boolean)
                MyBase.DoubleBuffered = value
            End Set
        End Property

        ''' <summary>
        ''' Drawing mode and style are fixed in the constructor; these properties report the fixed
        ''' values and ignore writes.
        ''' </summary>
        <Browsable(False)>
        Overloads Property DrawMode As DrawMode
            Get
                Return DrawMode.OwnerDrawFixed
            End Get
            Set(value As DrawMode)
                ' Ne rien faire
            End Set
        End Property

        <Browsable(False)>
        Overloads Property DropDownStyle As ComboBoxStyle
            Get
                Return ComboBoxStyle.DropDownList
            End Get
            Set(value As ComboBoxStyle)
                ' Ne rien faire
            End Set
        End Property

        Private _MenuDeroule As Boolean = False

        Private _UtiliserPoliceControl As Boolean = False
        ''' <summary>
        ''' Changing this rebuilds the list, which also resets the selection to the first font.
        ''' </summary>
        Property UtiliserPoliceControl As Boolean
            Get
                Return _UtiliserPoliceControl
            End Get
            Set(value As Boolean)
                _UtiliserPoliceControl = value
                ChargerPolices()
            End Set
        End Property

        Private _UtiliserGdi As Boolean = True
        Property UtiliserGDI As Boolean
            Get
                Return _UtiliserGdi
            End Get
            Set(value As Boolean)
                _UtiliserGdi = value
                Me.Invalidate()
            End Set
        End Property

#End Region

#Region "Constructeur"

        Public Sub New()
            MyBase.DoubleBuffered = False

            MyBase.DrawMode = DrawMode.OwnerDrawFixed
            MyBase.DropDownStyle = ComboBoxStyle.DropDownList

            ChargerPolices()
        End Sub

#End Region

#Region "Fonctions"

        Private Sub ChargerPolices()
            Dim f As FontFamily
            Dim Polices As List(Of String) = New List(Of String)

            Items.Clear()

            ' Families without a regular style are left out, since OnDrawItem creates every font
            ' with FontStyle.Regular.
            For Each f In FontFamily.Families
                If f.IsStyleAvailable(FontStyle.Regular) Then
                    Polices.Add(f.Name)
                End If
            Next

            Items.AddRange(Polices.ToArray)
            SelectedIndex = 0
        End Sub

#End Region

#Region "Redefinitions"

        ''' <summary>
        ''' Draws in two passes. The font is first built at the control's size to measure the label
        ''' height, then rebuilt at Size * row height / measured height so the text fills the row. A
        ''' size of 9, rows of 15 px and a measured height of 18 give 7.5. In control-font mode both
        ''' passes use the plain control size.
        ''' </summary>
        Protected Overrides Sub OnDrawItem(e As System.Windows.Forms.DrawItemEventArgs)
            Dim Libelle As String
            Dim Police As Font = Nothing
            Dim TailleMethode As Single
            Dim BrosseTexte As SolidBrush = Nothing
            Dim FormatTexte As StringFormat = Nothing

            e.DrawBackground()
            e.DrawFocusRectangle()
            Try
                If Not e.Index = -1 Then
                    Libelle = Me.Items.Item(e.Index).ToString

                    If Not _UtiliserPoliceControl Then
                        Police = New Font(Libelle, Me.Font.Size, FontStyle.Regular)
                    Else
                        Police = New Font(Me.Font.Name, Me.Font.Size, FontStyle.Regular)
                    End If

                    If _UtiliserGdi Then
                        TailleMethode = TextRenderer.MeasureText(Libelle, Police).Height
                    Else
                        TailleMethode = e.Graphics.MeasureString(Libelle, Police).Height
                    End If
                    ' The measuring font is released here because the variable is reused for the
                    ' drawing font; Finally disposes only that second one.
                    Police.Dispose()

                    If Not _UtiliserPoliceControl Then
                        Police = New Font(Libelle, Me.Font.Size * e.Bounds.Height / TailleMethode, FontStyle.Regular)
                    Else
                        Police = New Font(Me.Font.Name, Me.Font.Size, FontStyle.Regular)
                    End If

                    If _UtiliserGdi Then
                        Dim Flags As TextFormatFlags = TextFormatFlags.EndEllipsis _
                            Or TextFormatFlags.SingleLine _
                            Or TextFormatFlags.VerticalCenter
                        TextRenderer.DrawText(e.Graphics, Libelle, Police, e.Bounds, Me.ForeColor, Flags)
                    Else
                        FormatTexte = New StringFormat()
                        FormatTexte.Alignment = StringAlignment.Near
                        FormatTexte.LineAlignment = StringAlignment.Center
                        FormatTexte.Trimming = StringTrimming.EllipsisCharacter
                        FormatTexte.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.LineLimit

                        BrosseTexte = New SolidBrush(Me.ForeColor)

                        e.Graphics.DrawString(Libelle, Police, BrosseTexte, e.Bounds, FormatTexte)
                    End If
                End If

            Catch ex As Exception
            Finally
                ' Any exception while building or drawing leaves the row with only its background
                ' and focus rectangle, and these releases still run.
                If BrosseTexte IsNot Nothing Then
                    BrosseTexte.Dispose()
                End If

                If Police IsNot Nothing Then
                    Police.Dispose()
                End If

                If FormatTexte IsNot Nothing Then
                    FormatTexte.Dispose()
                End If
            End Try

            MyBase.OnDrawItem(e)
        End Sub

        Protected Overrides Sub OnDropDown(e As EventArgs)
            _MenuDeroule = True

            MyBase.OnDropDown(e)
        End Sub

        Protected Overrides Sub OnDropDownClosed(e As EventArgs)
            _MenuDeroule = False

            MyBase.OnDropDownClosed(e)
        End Sub

        Protected Overrides Sub WndProc(ByRef m As Message)
            ' &H20A is WM_MOUSEWHEEL; it reaches the base only while the list is open, as tracked
            ' by OnDropDown and OnDropDownClosed.
            If (m.Msg = &H20A) AndAlso (Not _MenuDeroule) Then Exit Sub

            MyBase.WndProc(m)
        End Sub

#End Region

    End Class
End Namespace
