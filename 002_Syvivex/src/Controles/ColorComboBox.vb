' Provides a drop-down list of colours, each row drawn as a filled swatch followed by its name,
' with the chosen colour read and set through Couleur. ChargerCouleurs builds the items for the
' set chosen by CouleursAfficher, sorts them and binds them with the ARGB integer as item value;
' OnDrawItem paints each row from that value, and OnSelectedValueChanged turns the selected value
' back into _Couleur. The control is held in owner-drawn, non-editable mode, and WndProc drops
' mouse-wheel messages unless _MenuDeroule, kept by the drop-down overrides, says the list is
' open.
Option Explicit On
Option Strict On
Option Infer Off
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Reflection
Imports System.Windows.Forms

Namespace Controles
Public Class ColorComboBox
    Inherits System.Windows.Forms.ComboBox

    Private _MenuDeroule As Boolean
    Private _CouleursAfficher As EnumCouleursCharger
    Private _Couleur As Color
    Private _AfficherCouleurTransparente As Boolean
    Private _UtiliserGdi As Boolean
    Private Const LARGEUR_COULEUR As Integer = 28
    Private Const MARGES As Integer = 2

    Public Enum EnumCouleursCharger
        Couleurs16
        CouleursWeb
        CouleursVraie
    End Enum

    Public Property CouleursAfficher() As EnumCouleursCharger
        Get
            Return _CouleursAfficher
        End Get
        Set(value As EnumCouleursCharger)
            _CouleursAfficher = value
            ChargerCouleurs()
        End Set
    End Property

    Public Property Couleur() As Color
        Get
            Return _Couleur
        End Get
        Set(ByVal value As Color)
            ' Only the selection is changed here; _Couleur follows through OnSelectedValueChanged,
            ' so with no items loaded the call is ignored and Couleur keeps its previous value.
            If Me.Items.Count <> 0 Then
                Me.SelectedValue = value.ToArgb()
            End If
        End Set
    End Property

    Public Property AfficherCouleurTransparente() As Boolean
        Get
            Return _AfficherCouleurTransparente
        End Get
        Set(value As Boolean)
            ' No reload happens here: the flag only affects the CouleursWeb set and is read the
            ' next time ChargerCouleurs runs, for example when CouleursAfficher is set.
            _AfficherCouleurTransparente = value
        End Set
    End Property

    Public Overloads Property DoubleBuffered() As Boolean
        Get
            Return MyBase.DoubleBuffered
        End Get
        Set(value As Boolean)
            MyBase.DoubleBuffered = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the designer; the getter always reports OwnerDrawFixed and the setter discards
    ''' the value, so the base mode set in the constructor stays and OnDrawItem draws every row.
    ''' </summary>
    <Browsable(False)>
    Public Shadows Property DrawMode() As System.Windows.Forms.DrawMode
        Get
            Return System.Windows.Forms.DrawMode.OwnerDrawFixed
        End Get
        Set(ByVal value As System.Windows.Forms.DrawMode)
        End Set
    End Property

    ''' <summary>
    ''' Likewise pinned to DropDownList, so the text cannot be edited and only listed colours can be
    ''' chosen.
    ''' </summary>
    <Browsable(False)>
    Public Shadows Property DropDownStyle() As System.Windows.Forms.ComboBoxStyle
        Get
            Return System.Windows.Forms.ComboBoxStyle.DropDownList
        End Get
        Set(ByVal value As System.Windows.Forms.ComboBoxStyle)
        End Set
    End Property

    Public Property UtiliserGDI() As Boolean
        Get
            Return _UtiliserGdi
        End Get
        Set(ByVal value As Boolean)
            _UtiliserGdi = value
            Invalidate()
        End Set
    End Property


    Public Sub New()
        MyBase.New()
        ' The base properties are set directly because the shadowing properties above ignore
        ' writes.
        MyBase.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        MyBase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        _MenuDeroule = False
        _CouleursAfficher = ColorComboBox.EnumCouleursCharger.CouleursWeb
        _Couleur = Color.Black
        _AfficherCouleurTransparente = False
        _UtiliserGdi = True
        ChargerCouleurs()
    End Sub

    Private Sub ChargerCouleurs()
        Dim i, j, k As Integer
        Dim lst As New List(Of ColorItem)
        Dim liste As PropertyInfo()
        Dim l As PropertyInfo

        Select Case _CouleursAfficher
            Case ColorComboBox.EnumCouleursCharger.Couleurs16
                lst.Add(New ColorItem(Color.Cyan.ToArgb(), Color.Cyan.Name))
                lst.Add(New ColorItem(Color.Green.ToArgb(), Color.Green.Name))
                lst.Add(New ColorItem(Color.Navy.ToArgb(), Color.Navy.Name))
                lst.Add(New ColorItem(Color.Silver.ToArgb(), Color.Silver.Name))
                lst.Add(New ColorItem(Color.Black.ToArgb(), Color.Black.Name))
                lst.Add(New ColorItem(Color.Gray.ToArgb(), Color.Gray.Name))
                lst.Add(New ColorItem(Color.Olive.ToArgb(), Color.Olive.Name))
                lst.Add(New ColorItem(Color.Teal.ToArgb(), Color.Teal.Name))
                lst.Add(New ColorItem(Color.Blue.ToArgb(), Color.Blue.Name))
                lst.Add(New ColorItem(Color.Lime.ToArgb(), Color.Lime.Name))
                lst.Add(New ColorItem(Color.Purple.ToArgb(), Color.Purple.Name))
                lst.Add(New ColorItem(Color.White.ToArgb(), Color.White.Name))
                lst.Add(New ColorItem(Color.Magenta.ToArgb(), Color.Magenta.Name))
                lst.Add(New ColorItem(Color.Maroon.ToArgb(), Color.Maroon.Name))
                lst.Add(New ColorItem(Color.Red.ToArgb(), Color.Red.Name))
                lst.Add(New ColorItem(Color.Yellow.ToArgb(), Color.Yellow.Name))
            Case EnumCouleursCharger.CouleursWeb
                liste = GetType(Color).GetProperties(BindingFlags.Public Or BindingFlags.Static)
                For Each l In liste
                    ' Transparent is left out unless AfficherCouleurTransparente is set; every
                    ' other public static Color property becomes an item named after the property.
                    If _AfficherCouleurTransparente OrElse String.CompareOrdinal(l.Name, "Transparent") <> 0 Then
                        lst.Add(New ColorItem(Color.FromName(l.Name).ToArgb(), l.Name))
                    End If
                Next
            Case EnumCouleursCharger.CouleursVraie
                ' Each channel takes the six levels 0, 51, 102, 153, 204 and 255, giving 216
                ' colours; for i = 51, j = 204, k = 153 the item is named 33CC99.
                For i = 0 To 255 Step 51
                    For j = 0 To 255 Step 51
                        For k = 0 To 255 Step 51
                            lst.Add(New ColorItem(Color.FromArgb(i, j, k).ToArgb(), i.ToString("X2") & j.ToString("X2") & k.ToString("X2")))
                        Next
                    Next
                Next
        End Select

        ' The order comes from ColorItem.Comparer and is applied before binding, so the list shows
        ' in that order.
        lst.Sort(New ColorItem.Comparer())

        ' Unbinding first lets ValueMember and DisplayMember be set before the new array is bound;
        ' Id becomes the value read by Couleur and OnSelectedValueChanged, Valeur the shown text.
        Me.DataSource = Nothing
        Me.ValueMember = "Id"
        Me.DisplayMember = "Valeur"
        Me.DataSource = lst.ToArray()
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        Dim RectTexte As Rectangle
        Dim ItemCouleur As ColorItem
        Dim sb As SolidBrush = Nothing
        Dim sf As StringFormat = Nothing

        ' Background and focus rectangle are drawn before the Try, so a row shows its selection
        ' state even when Index is -1 or drawing fails.
        e.DrawBackground()
        e.DrawFocusRectangle()

        Try
            If e.Index <> -1 Then
                ItemCouleur = CType(Me.Items(e.Index), ColorItem)

                sb = New SolidBrush(Color.FromArgb(ItemCouleur.Id))
                ' With Bounds at (0, 0, 200, 16) the swatch is (2, 2, 28, 12), inset by MARGES
                ' from the top, left and bottom.
                RectTexte = New Rectangle(e.Bounds.Left + MARGES, e.Bounds.Top + MARGES, LARGEUR_COULEUR, e.Bounds.Height - (2 * MARGES))
                e.Graphics.FillRectangle(sb, RectTexte)
                e.Graphics.DrawRectangle(Pens.Black, RectTexte)

                ' The text starts 4 pixels after the swatch: for the same bounds it is (34, 0,
                ' 168, 16), width 200 - 28 - 4.
                RectTexte = New Rectangle(RectTexte.Right + (2 * MARGES), e.Bounds.Top, e.Bounds.Width - RectTexte.Width - (2 * MARGES), e.Bounds.Height)

                If _UtiliserGdi Then
                    Dim Alignment As TextFormatFlags = TextFormatFlags.EndEllipsis Or TextFormatFlags.SingleLine Or TextFormatFlags.VerticalCenter
                    TextRenderer.DrawText(e.Graphics, ItemCouleur.Valeur, e.Font, RectTexte, e.ForeColor, Alignment)
                Else
                    sf = New StringFormat()
                    sf.Alignment = StringAlignment.Near
                    sf.LineAlignment = StringAlignment.Center
                    sf.Trimming = StringTrimming.EllipsisCharacter
                    sf.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.LineLimit
                    ' The swatch brush is done with, so it is replaced by one in the text colour;
                    ' the Finally block disposes whichever brush sb holds last.
                    sb.Dispose()
                    sb = New SolidBrush(e.ForeColor)
                    e.Graphics.DrawString(ItemCouleur.Valeur, e.Font, sb, RectTexte, sf)
                End If
            End If
        Catch
        Finally
            If sb IsNot Nothing Then sb.Dispose()
            If sf IsNot Nothing Then sf.Dispose()
        End Try

        MyBase.OnDrawItem(e)
    End Sub

    Protected Overrides Sub OnSelectedValueChanged(ByVal e As EventArgs)
        ' SelectedValue is Nothing when nothing is selected, such as while DataSource is cleared
        ' in ChargerCouleurs; _Couleur then keeps its value.
        If Me.SelectedValue IsNot Nothing Then
            _Couleur = Color.FromArgb(CInt(Me.SelectedValue))
        End If

        MyBase.OnSelectedValueChanged(e)
    End Sub

    Protected Overrides Sub OnDropDown(ByVal e As EventArgs)
        _MenuDeroule = True
        MyBase.OnDropDown(e)
    End Sub

    Protected Overrides Sub OnDropDownClosed(ByVal e As EventArgs)
        _MenuDeroule = False
        MyBase.OnDropDownClosed(e)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Stoper le traitement du message: l'utilisateur ne doit pas être en mesure de modifier la sélection.
        If (m.Msg = &H20A) AndAlso Not _MenuDeroule Then ' WM_MOUSEWHEEL
            ' Returning skips MyBase.WndProc, so a wheel turn over the closed control is
            ' discarded; while the list is open it passes through and scrolls the list.
            Return
        End If

        ' Traitement normal de la fenêtre
        MyBase.WndProc(m)
    End Sub
End Class

End Namespace
