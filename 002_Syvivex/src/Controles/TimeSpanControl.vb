Namespace Controles
''' <summary>
''' Duration editor built on DomainUpDown whose items and Text are unused. The text is always built
''' from Value and Format, and each editable part is a FormatChamps covering a character range of
''' it.
''' </summary>
Public Class TimeSpanControl : Inherits DomainUpDown
#Region "Attributs"
	Public Event ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

	Private _Format As String
	Private _FormatChamps As New List(Of FormatChamps)
	Private _Index As Integer
	''' <summary>
	''' Holds only the magnitude and is never negative after the Value setter; the sign is kept in
	''' _ValeurNegative.
	''' </summary>
	Private _Valeur As TimeSpan
	Private _ValeurNegative As Boolean
	''' <summary>
	''' Entry i is the width of the first i + 1 characters, used to map a click to a character.
	''' </summary>
	Private _LargeurCaracteres() As Single
	''' <summary>
	''' When set, the next digit typed replaces the current field instead of shifting into it.
	''' </summary>
	Private _ResetNombreSaisie As Boolean
	Private _LectureSeule As Boolean
	Private _AutoriserValeurNegatif As Boolean
	''' <summary>
	''' Set by the spin buttons so OnMouseDown keeps the current field rather than choosing one by
	''' position; cleared on mouse up.
	''' </summary>
	Private _ClicBouton As Boolean
#End Region


#Region "Proprietes Outrepassees"
	Public Shadows Property DoubleBuffered As Boolean
		Get
			Return MyBase.DoubleBuffered
		End Get
		Set(ByVal value As Boolean)
			MyBase.DoubleBuffered = value
		End Set
	End Property

	<ComponentModel.Browsable(False)>
	Public Overloads Property InterceptArrowKeys As Boolean
		Get
			Return MyBase.InterceptArrowKeys
		End Get
		Set(ByVal value As Boolean)
			' ne pas utiliser, dans cette class il y a une gestion maisant
		End Set
	End Property

	<ComponentModel.Browsable(False)>
	Public Shadows Property Items As DomainUpDownItemCollection
		Get
			Return MyBase.Items
		End Get
		Set(ByVal value As DomainUpDownItemCollection)
			'ne pas utiliser, car on utilise pas la collection de items
		End Set
	End Property

	''' <summary>
	''' Setter ignored; only AfficherTexte writes the base text.
	''' </summary>
	<ComponentModel.Browsable(False)>
	Public Overrides Property Text As String
		Get
			Return MyBase.Text
		End Get
		Set(ByVal value As String)
			' ne pas utiliser, on affiche le temps (timespan) depuis l'objet.Value
		End Set
	End Property

	Public Property [ReadOnly] As Boolean
		Get
			Return _LectureSeule
		End Get
		Set(ByVal value As Boolean)
			' The base read-only mode stays off; this class blocks edits itself and clears the
			' selection.
			MyBase.ReadOnly = False
			_LectureSeule = value
		End Set
	End Property

#End Region

	''' <summary>
	''' format du temps
	''' </summary>
	Public Property Format As String
		Get
			Return _Format
		End Get
		Set(ByVal value As String)
			' Fields are rebuilt from the format before the text is shown, and the selection uses
			' their new positions.
			_Format = value
			InitialiserFormatChamps()
			AfficherTexte()
			SelectionnerChamps()
		End Set
	End Property

	''' <summary>
	''' temps (timespan)
	''' </summary>
	<ComponentModel.Browsable(False),
	ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
	Public Property Value As TimeSpan
		Get
			If _ValeurNegative = False Then
				Return _Valeur
			Else
				Return _Valeur.Negate()
			End If
		End Get
		Set(ByVal v As TimeSpan)
			If (v < TimeSpan.Zero) AndAlso _AutoriserValeurNegatif = False Then 'controle des valeurs
				_Valeur = TimeSpan.Zero
			Else
				_Valeur = v
			End If

			If _Valeur < TimeSpan.Zero Then
				' TimeSpan.MinValue cannot be negated and throws OverflowException here.
				_Valeur = v.Negate()
				_ValeurNegative = True
			Else
				_ValeurNegative = False
			End If

			InitialiserFormatChamps()
			AfficherTexte()
			SelectionnerChamps()
		End Set
	End Property

	''' <summary>
	''' permet de sélectionner ton autorisation d'utiliser les valeur negative ou pas
	''' </summary>
	Public Property AutoriserValeurNegatif As Boolean
		Get
			Return _AutoriserValeurNegatif
		End Get
		Set(ByVal value As Boolean)
			' Adds or removes the sign field at index 0, shifting every other field by one
			' character.
			_AutoriserValeurNegatif = value
			' Without the sign field the value is its magnitude, as the text shows.
			If value = False Then _ValeurNegative = False
			InitialiserFormatChamps()
			AfficherTexte()
			SelectionnerChamps()
		End Set
	End Property

	''' <summary>
	''' définit le control TimeSpanControl et modifie les propriétés
	''' </summary>
	Public Sub New()
		MyBase.DoubleBuffered = False
		MyBase.InterceptArrowKeys = False 'utiliser pour qu'il ne puisse pas lancer des event click sur les boutons haut bas
		Me.Controls.Item(1).Cursor = Cursors.Default

		_Valeur = TimeSpan.Zero
		_Index = 0
		_ResetNombreSaisie = False
		_LectureSeule = False
		_AutoriserValeurNegatif = False
		_ClicBouton = False

		' Runs after the fields above because building the fields reads _Valeur and
		' _AutoriserValeurNegatif.
		Format = "hh : mm : ss . fff"

		' Mouse moves over the child control do not reach OnMouseMove.
		AddHandler Me.Controls.Item(1).MouseMove, AddressOf MouseMoveControl2
	End Sub

	''' <summary>
	''' initialise les champs concernant l'affichage du temps avec les éléments de temps
	''' </summary>
	Private Sub InitialiserFormatChamps()
		' Each run of h, m, s or f characters becomes one field named after its first letter. Any
		' other character ends the run, and a character after a backslash is skipped.
		Dim compteurFormatChamps, IndexDebut As Integer
		IndexDebut = -1 : Dim FormatControl As Char
		Dim CompteurAutre As Integer = 0
		Dim TailleDureTimeSpan As Integer = 0
		_FormatChamps.Clear()
		Dim champs As FormatChamps
		Dim PremierFormat As Boolean = True
		Dim FinChamps As Boolean

		If _AutoriserValeurNegatif = True Then _FormatChamps.Add(New FormatChamps(_ValeurNegative)) 'ajout du champs représentant les nombre negatif

		'initialisation des champs
		For compteurFormatChamps = 0 To _Format.Length - 1
			FinChamps = False

			'analyse caractère
			If compteurFormatChamps = 0 OrElse _Format.Chars(compteurFormatChamps - 1) <> "\"c Then 'pas échappement (\)

				If (_Format.Chars(compteurFormatChamps) = "h"c OrElse _Format.Chars(compteurFormatChamps) = "m"c OrElse _Format.Chars(compteurFormatChamps) = "s"c) OrElse _Format.Chars(compteurFormatChamps) = "f"c Then
					CompteurAutre += 1
					' This is the position in the displayed text: the format position plus the
					' extra digits of earlier wide fields.
					If IndexDebut = -1 Then FormatControl = _Format.Chars(compteurFormatChamps) : IndexDebut = compteurFormatChamps + TailleDureTimeSpan 'mémorisation caractère de type format
				Else
					FinChamps = True
				End If
			End If

			'création nouveau champs par rapport du précédent
			If FinChamps OrElse compteurFormatChamps = _Format.Length - 1 Then 'si la valeur est un caractère de champs
				If IndexDebut <> -1 Then

					' Leaves room for the leading "-" or space written by AfficherTexte.
					IndexDebut = If(_AutoriserValeurNegatif, IndexDebut + 1, IndexDebut)
					champs = New FormatChamps
					champs.Format = FormatControl : champs.IndexDebut = IndexDebut

					If FormatControl = "h"c Then
						' The first unit takes the whole total and may outgrow the format width.
						' Later units hold only their 0 to 59 part.
						champs.Nombre = Math.Floor(_Valeur.TotalHours)
						champs.Taille = champs.Nombre.ToString.Length
						If champs.Taille < CompteurAutre Then
							champs.Taille = CompteurAutre
						ElseIf champs.Taille > CompteurAutre Then
							TailleDureTimeSpan += champs.Taille - CompteurAutre
						End If
						champs.NombreMin = 0
						champs.NombreMax = Math.Pow(10, champs.Taille) - 1
					ElseIf FormatControl = "m"c Then
						If PremierFormat = False Then
							champs.Nombre = Math.Floor(_Valeur.Minutes)
							champs.Taille = CompteurAutre
							champs.NombreMin = 0
							champs.NombreMax = 59
						Else
							champs.Nombre = Math.Floor(_Valeur.TotalMinutes)
							champs.Taille = champs.Nombre.ToString.Length
							If champs.Taille < CompteurAutre Then
								champs.Taille = CompteurAutre
							ElseIf champs.Taille > CompteurAutre Then
								TailleDureTimeSpan += champs.Taille - CompteurAutre
							End If
							champs.NombreMin = 0
							champs.NombreMax = Math.Pow(10, champs.Taille) - 1
						End If
					ElseIf FormatControl = "s"c Then
						If PremierFormat = False Then
							champs.Nombre = Math.Floor(_Valeur.Seconds)
							champs.Taille = CompteurAutre
							champs.NombreMin = 0
							champs.NombreMax = 59
						Else
							champs.Nombre = Math.Floor(_Valeur.TotalSeconds)
							champs.Taille = champs.Nombre.ToString.Length
							If champs.Taille < CompteurAutre Then
								champs.Taille = CompteurAutre
							ElseIf champs.Taille > CompteurAutre Then
								TailleDureTimeSpan += champs.Taille - CompteurAutre
							End If
							champs.NombreMin = 0
							champs.NombreMax = Math.Pow(10, champs.Taille) - 1
						End If
					ElseIf FormatControl = "f"c Then
#Region "ms"
						' The fraction is kept as a number of format digits. For example, "fff" on
						' 1.2345 s gives 2,345,000 ticks \ 10,000 = 234.
						champs.Nombre = (_Valeur.Ticks Mod TimeSpan.TicksPerSecond) \ (TimeSpan.TicksPerSecond \ CInt(Math.Pow(10, CompteurAutre)))
						champs.Taille = CompteurAutre
						champs.NombreMin = 0
						champs.NombreMax = Math.Pow(10, champs.Taille) - 1

#End Region
					End If
					_FormatChamps.Add(champs) : PremierFormat = False
				End If
				IndexDebut = -1 : CompteurAutre = 0
			End If
		Next

	End Sub

	''' <summary>
	''' permet de calculer la valeur total timespan suivant les valeurs saisie par l'utilision
	''' </summary>
	Private Sub CalculerValeur()
		' Out-of-range numbers wrap without carrying: minutes 60 become 0 and -1 becomes 59. The
		' value is rebuilt from zero, and each field adds the gap between its number and the
		' matching part built so far.
		Dim compteurFormat As Integer
		' Previous value with its sign, so that ValueChanged is raised only on change.
		Dim Valeur As TimeSpan = Value
		_Valeur = TimeSpan.Zero
		Dim PremierFormat As Boolean = True

		For compteurFormat = 0 To _FormatChamps.Count - 1
			If _FormatChamps.Item(compteurFormat).Nombre < _FormatChamps.Item(compteurFormat).NombreMin Then
				_FormatChamps.Item(compteurFormat).Nombre = _FormatChamps.Item(compteurFormat).NombreMax
			ElseIf _FormatChamps.Item(compteurFormat).Nombre > _FormatChamps.Item(compteurFormat).NombreMax Then
				_FormatChamps.Item(compteurFormat).Nombre = _FormatChamps.Item(compteurFormat).NombreMin
			End If

			If _FormatChamps.Item(compteurFormat).Format = "-"c Then 'si c'est la donnée valeur négative
				If _FormatChamps.Item(compteurFormat).Nombre = 0 Then
					_ValeurNegative = False
				Else
					_ValeurNegative = True
				End If
			ElseIf _FormatChamps.Item(compteurFormat).Format = "h"c Then
				_Valeur = _Valeur.Add(TimeSpan.FromHours(_FormatChamps.Item(compteurFormat).Nombre - Math.Floor(_Valeur.TotalHours)))
				PremierFormat = False
			ElseIf _FormatChamps.Item(compteurFormat).Format = "m"c Then
				If PremierFormat = False Then
					_Valeur = _Valeur.Add(TimeSpan.FromMinutes(_FormatChamps.Item(compteurFormat).Nombre - (_Valeur.Minutes)))
				Else
					_Valeur = _Valeur.Add(TimeSpan.FromMinutes(_FormatChamps.Item(compteurFormat).Nombre - (Math.Floor(_Valeur.TotalMinutes))))
				End If
				PremierFormat = False
			ElseIf _FormatChamps.Item(compteurFormat).Format = "s"c Then
				If PremierFormat = False Then
					_Valeur = _Valeur.Add(TimeSpan.FromSeconds((_FormatChamps.Item(compteurFormat).Nombre) - (_Valeur.Seconds)))
				Else
					_Valeur = _Valeur.Add(TimeSpan.FromSeconds(_FormatChamps.Item(compteurFormat).Nombre - (Math.Floor(_Valeur.TotalSeconds))))
				End If
				PremierFormat = False
			ElseIf _FormatChamps.Item(compteurFormat).Format = "f"c Then
#Region "ms"
				' These are the ticks for the fraction: 234 with three digits gives 234 × 10,000 =
				' 2,340,000, replacing the sub-second ticks.
				Dim ValeurMs As Integer = _FormatChamps.Item(compteurFormat).Nombre * (TimeSpan.TicksPerSecond \ CInt(Math.Pow(10, _FormatChamps.Item(compteurFormat).Taille)))
				_Valeur = _Valeur.Add(TimeSpan.FromTicks((ValeurMs - (_Valeur.Ticks Mod TimeSpan.TicksPerSecond))))
				PremierFormat = False
#End Region
			End If
		Next

		AfficherTexte()
		SelectionnerChamps()

		If Value <> Valeur Then RaiseEvent ValueChanged(Me, New System.EventArgs)

	End Sub

	''' <summary>
	''' affiche le temps
	''' </summary>
	Private Sub AfficherTexte()
		' Only space, colon and dot are escaped for the TimeSpan custom format. Any other literal
		' must already be escaped in Format, or ToString throws FormatException.
		Dim limitations, texte As String
		' The first unit field holds the whole total (25 hours, 75 minutes), which the format
		' letters would cut to 0 to 23 or 0 to 59: its letters become that number, quoted.
		Dim Champs As FormatChamps = _FormatChamps.Find(Function(c) c.Format <> "-"c)
		limitations = _Format
		If Champs IsNot Nothing AndAlso Champs.Format <> "f"c Then
			Dim Debut As Integer = If(_AutoriserValeurNegatif, Champs.IndexDebut - 1, Champs.IndexDebut)
			Dim Fin As Integer = Debut
			While Fin < _Format.Length AndAlso "hmsf".IndexOf(_Format.Chars(Fin)) <> -1
				Fin += 1
			End While
			limitations = _Format.Remove(Debut, Fin - Debut).Insert(Debut, "'" & Champs.Nombre.ToString.PadLeft(Champs.Taille, "0"c) & "'")
		End If
		'limitations
		limitations = limitations.Replace(" ", "\ ").Replace(":", "\:").Replace(".", "\.")
		texte = _Valeur.ToString(limitations)

		' The sign character is always present, "-" or a space, so the fields keep their
		' positions.
		If _AutoriserValeurNegatif = False Then
			MyBase.Text = texte
		Else
			If _ValeurNegative = True Then
				MyBase.Text = "-" & texte
			Else
				MyBase.Text = " " & texte
			End If
		End If

		Call Me.MesurerLargeurCaracteres()
	End Sub

	''' <summary>
	''' calcule la distance lettre par lettre et les mémorisent
	''' </summary>
	Private Sub MesurerLargeurCaracteres()
		Dim compteurCara As Integer

		ReDim _LargeurCaracteres(0 To Me.Text.Length - 1)

		Dim g As Drawing.Graphics = Me.CreateGraphics
		g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
		Dim f As New Drawing.StringFormat(Drawing.StringFormat.GenericTypographic)
		f.FormatFlags = StringFormatFlags.MeasureTrailingSpaces

		For compteurCara = 0 To _LargeurCaracteres.Length - 1
			_LargeurCaracteres(compteurCara) = g.MeasureString(MyBase.Text.Substring(0, compteurCara + 1), Me.Font, Me.Width, f).Width
		Next
		g.Dispose() : f.Dispose()
	End Sub

	''' <summary>
	''' sélectionne dans le control visuel saisie le champs actuelle
	''' </summary>
	Private Sub SelectionnerChamps()
		' The field index wraps: left from the first field goes to the last, and right from the
		' last goes to the first.
		If _LectureSeule = False Then
			'limitation index champs
			If _Index < 0 Then
				_Index = _FormatChamps.Count - 1
			ElseIf _Index > _FormatChamps.Count - 1 Then
				_Index = 0
			End If

			'sélection
			If _FormatChamps.Count <> 0 Then Me.Select(_FormatChamps.Item(_Index).IndexDebut, _FormatChamps.Item(_Index).Taille)
		Else
			Me.Select(0, 0)
		End If
	End Sub

#Region "Event"

	Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
		_ResetNombreSaisie = True
		'cache le caret
		Fonctions.API.HideCaret(Me.Controls.Item(1).Handle)
		MyBase.OnGotFocus(e)
	End Sub

	''' <summary>
	''' gère l'action de la roulette de la souris sur le control
	''' </summary>
	Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
		If _LectureSeule = False Then
			If e.Delta > 0 Then 'molette haut
				_FormatChamps.Item(_Index).Nombre += 1
			Else 'molette bas
				_FormatChamps.Item(_Index).Nombre -= 1
			End If

			Call CalculerValeur()
		End If

		'cache le caret
		Fonctions.API.HideCaret(Me.Controls.Item(1).Handle)
		' delta nul pour la base : sinon elle rappelle UpButton ou DownButton, qui change le champ
		' une seconde fois et laisse _ClicBouton levé
		MyBase.OnMouseWheel(New MouseEventArgs(e.Button, e.Clicks, e.X, e.Y, 0))
	End Sub

	''' <summary>
	''' gère le click et la souris (restriction que sur le control visuel principal)
	''' </summary>
	Private Sub MouseMoveControl2(ByVal sender As Object, ByVal e As MouseEventArgs)
		If MouseButtons <> MouseButtons.None Then 'si le click est appuyé
			Call SelectionnerChamps()

			'cache le caret
			Fonctions.API.HideCaret(Me.Controls.Item(1).Handle)
		End If
	End Sub

	''' <summary>
	''' gère le déplacement de la souris sur le control
	''' </summary>
	Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
		If MouseButtons <> MouseButtons.None Then 'si le click est appuyé
			Call SelectionnerChamps()

			'cache le caret
			Fonctions.API.HideCaret(Me.Controls.Item(1).Handle)
		End If

		MyBase.OnMouseMove(e)
	End Sub

	''' <summary>
	''' gère le click sur le control
	''' </summary>
	Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
		If _LectureSeule = False Then
			If _ClicBouton = False Then
				Dim CompteurLargeurCaracteres, compteurFormat As Integer
				Dim IndexPrec As Integer = _Index
				While (CompteurLargeurCaracteres < _LargeurCaracteres.Length) AndAlso (e.X > _LargeurCaracteres(CompteurLargeurCaracteres))
					CompteurLargeurCaracteres += 1
				End While

				compteurFormat = 0
				' Picks the first field ending at or after that count. A click past the last field
				' gives Count, which SelectionnerChamps wraps to the first field.
				While (compteurFormat < _FormatChamps.Count) AndAlso (CompteurLargeurCaracteres > _FormatChamps.Item(compteurFormat).IndexDebut + _FormatChamps.Item(compteurFormat).Taille)
					compteurFormat += 1
				End While
				_Index = compteurFormat
				If IndexPrec <> _Index Then _ResetNombreSaisie = True

				Call SelectionnerChamps()
			End If
		End If

		'cache le caret
		Fonctions.API.HideCaret(Me.Controls.Item(1).Handle)

		MyBase.OnMouseDown(e)
	End Sub

	''' <summary>
	''' gère le released de la souris
	''' </summary>
	Protected Overrides Sub OnMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)
		_ClicBouton = False

		Call SelectionnerChamps()

		'cache le caret
		Fonctions.API.HideCaret(Me.Controls.Item(1).Handle)

		MyBase.OnMouseUp(mevent)
	End Sub

	''' <summary>
	''' gère le déplacement entre champs et mets à jour la valeur
	''' </summary>
	Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
		If _LectureSeule = False Then
			' Top-row (48 to 57) and keypad (96 to 105) digit keys are left to OnKeyPress. Every
			' other key is handled here and suppressed below.
			If (e.KeyCode >= Keys.D0 AndAlso e.KeyCode <= Keys.D9) OrElse
					(e.KeyCode >= Keys.NumPad0 AndAlso e.KeyCode <= Keys.NumPad9) Then
				'pour permettre l'appel à OnKeyPress
				e.Handled = False
			Else
				If e.KeyCode = Keys.Up Then
					'incrémente le champs actuel
					_FormatChamps.Item(_Index).Nombre += 1
					Call CalculerValeur()

				ElseIf e.KeyCode = Keys.Down Then
					'décrémente le champs actuel
					_FormatChamps.Item(_Index).Nombre -= 1
					Call CalculerValeur()

				ElseIf e.KeyCode = Keys.Delete OrElse
						e.KeyCode = Keys.Clear OrElse
						e.KeyCode = Keys.OemClear Then
					'remet à zéro le nombre
					_FormatChamps.Item(_Index).Nombre = _FormatChamps.Item(_Index).NombreMin
					Call CalculerValeur()

				ElseIf e.KeyCode = Keys.Back Then
					'remet le nombre à zero et recule le champ
					_FormatChamps.Item(_Index).Nombre = _FormatChamps.Item(_Index).NombreMin
					Call CalculerValeur()
					_Index -= 1
					Call SelectionnerChamps()
					_ResetNombreSaisie = True

				ElseIf e.KeyCode = Keys.Left Then
					'sélectionne le champs précédent
					_Index -= 1
					Call SelectionnerChamps()
					_ResetNombreSaisie = True

				ElseIf e.KeyCode = Keys.Right OrElse
						 e.KeyCode = Keys.Space Then
					'sélectionne le champs suivant
					_Index += 1
					Call SelectionnerChamps()
					_ResetNombreSaisie = True

				ElseIf e.KeyCode = Keys.OemMinus OrElse
							 e.KeyCode = Keys.Subtract Then
					'active la valeur négative
					If _FormatChamps.Item(_Index).Format = "-"c Then
						_FormatChamps.Item(_Index).Nombre = 1
						Call CalculerValeur() : Call SelectionnerChamps()
					End If
				ElseIf e.KeyCode = Keys.Oemplus OrElse
							 e.KeyCode = Keys.Add Then
					'active la valeur positive
					If _FormatChamps.Item(_Index).Format = "-"c Then
						_FormatChamps.Item(_Index).Nombre = 0
						Call CalculerValeur() : Call SelectionnerChamps()
					End If
				End If

				e.Handled = True
				e.SuppressKeyPress = True
			End If
		End If

		MyBase.OnKeyDown(e)
	End Sub

	''' <summary>
	''' modifie la valeur d'un champs suivant une touche numérique
	''' </summary>
	Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
		If _LectureSeule = False Then
			Dim Chiffre As Integer
			Dim Champs As FormatChamps = _FormatChamps.Item(_Index)

			' Typing shifts the digit in and keeps the last Taille - 1 digits. With width 2,
			' typing 5 then 7 gives 57. Typing 3 next gives 73, which exceeds 59 for minutes and
			' restarts as 3.
			If Integer.TryParse(e.KeyChar, Chiffre) Then
				'incrémente le champs actuel
				Champs.Nombre = ((Champs.Nombre Mod CInt(Math.Pow(10, Champs.Taille - 1))) * 10) + Chiffre

				'si nouveau départ ou la valeur est hors limit
				If _ResetNombreSaisie OrElse Champs.Nombre > Champs.NombreMax Then
					Champs.Nombre = Chiffre
				End If

				Call CalculerValeur()
				'remettre la memorisation nombre saisie
				_ResetNombreSaisie = False
			ElseIf e.KeyChar = "-"c Then
				'active la valeur négative
				If _FormatChamps.Item(_Index).Format = "-"c Then
					_FormatChamps.Item(_Index).Nombre = 1
					Call CalculerValeur() : Call SelectionnerChamps()
				End If
			ElseIf e.KeyChar = "+"c Then
				'active la valeur positive
				If _FormatChamps.Item(_Index).Format = "-"c Then
					_FormatChamps.Item(_Index).Nombre = 0
					Call CalculerValeur() : Call SelectionnerChamps()
				End If
			End If

			Champs = Nothing : e.Handled = True
		End If

		MyBase.OnKeyPress(e)
	End Sub

	''' <summary>
	''' gère le click sur le bouton haut
	''' </summary>
	Public Overrides Sub UpButton()
		If _LectureSeule = False Then
			_ClicBouton = True

			'incrémente le champs actuel
			_FormatChamps.Item(_Index).Nombre += 1
			Call CalculerValeur()
		End If

		'cache le caret
		Fonctions.API.HideCaret(Me.Controls.Item(1).Handle)
	End Sub

	''' <summary>
	''' gère le click sur le bouton bas
	''' </summary>
	Public Overrides Sub DownButton()
		If _LectureSeule = False Then
			_ClicBouton = True

			'décrémente le champs actuel
			_FormatChamps.Item(_Index).Nombre -= 1
			Call CalculerValeur()
		End If

		'cache le caret
		Fonctions.API.HideCaret(Me.Controls.Item(1).Handle)
	End Sub
#End Region

	''' <summary>
	''' class servant à stocker les données de format des divers champs
	''' </summary>
	Private Class FormatChamps
		''' <summary>
		''' Format is the unit letter, or "-" for the sign field, and IndexDebut and Taille give the
		''' field's character range. Nombre may lie outside NombreMin..NombreMax until
		''' CalculerValeur wraps it.
		''' </summary>
		Public Format As Char
		Public IndexDebut As Integer
		Public Taille As Integer
		Public Nombre As Integer
		Public NombreMin As Integer
		Public NombreMax As Integer

		Public Sub New()
			Format = "h"c : IndexDebut = 0 : Taille = 0 : Nombre = 0 : NombreMin = 0 : NombreMax = 0
		End Sub

		Public Sub New(ByVal ValeurNegative As Boolean)
			' Sign field: one character at text position 0, where Nombre 1 means negative and 0
			' positive.
			Format = "-"c : IndexDebut = 0 : Taille = 1
			If ValeurNegative Then Nombre = 1 Else Nombre = 0
			NombreMin = 0 : NombreMax = 1
		End Sub
	End Class

End Class
End Namespace
