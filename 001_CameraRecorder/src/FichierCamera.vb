' Records camera images to a pair of files and reads them back by time, index or elapsed time. The
' index file holds one fixed 25-byte entry per image, and the image file with the same base name
' holds the raw image bytes. Entry 0 of the index is always a synchronisation entry that stores
' the reference time, not an image. Ouvrir loads every entry into _Enregistrements, and
' EcrireImage and EcrireEnregistrement keep that list, both files and the filtered, sorted view in
' step. In passage mode, images wait in a memory buffer and are written only around queued
' passages, once enough images after each passage have arrived.
Imports System.IO
Imports System.Runtime.InteropServices


Public Class FichierCamera

	''' <summary>
	''' A passage waiting in the buffer, with its time, transponder and flag bits. The buffered
	''' images around that time are saved once the window after the passage has been received.
	''' </summary>
	Public Class EnregistrementMemoireTampon

		Public DateHeure As DateTime
		Public Transpondeur As Integer
		Public Flag As Enregistrement.EnumFlag


		Public Sub New()

			DateHeure = DateTime.MinValue
			Transpondeur = 0
			Flag = Enregistrement.EnumFlag.Aucun

		End Sub

		Public Sub New(ByVal DateHeure As DateTime, ByVal Transpondeur As Integer, ByVal Flag As Enregistrement.EnumFlag)

			Me.DateHeure = DateHeure
			Me.Transpondeur = Transpondeur
			Me.Flag = Flag

		End Sub

	End Class

	''' <summary>
	''' Result of an image lookup: the stored time, the time elapsed since the reference, the
	''' entry's position in _Enregistrements and the image bytes read from the image file.
	''' </summary>
	Public Class Recherche

		Public DateHeure As DateTime
		Public TempsEcoule As TimeSpan
		Public Index As Integer
		Public Octets As Byte()


		Public Sub New()

			DateHeure = DateTime.MinValue
			TempsEcoule = TimeSpan.Zero
			Index = 0
			Octets = Nothing

		End Sub

		Public Sub New(ByVal DateHeure As DateTime, ByVal TempsEcoule As TimeSpan, ByVal Index As Integer, ByVal Octets As Byte())

			Me.DateHeure = DateHeure
			Me.TempsEcoule = TempsEcoule
			Me.Index = Index
			Me.Octets = Octets

		End Sub

	End Class

	''' <summary>
	''' In-memory copy of one index entry. Index is both its position in _Enregistrements and its
	''' slot in the index file, so its byte offset there is Index * TAILLE_DONNEES.
	''' </summary>
	Public Class Enregistrement

		Public DateHeure As DateTime
		Public TailleImage As Integer
		Public PositionImage As Long
		Public Transpondeur As Integer
		Public Flag As Byte

		Public Index As Integer


		''' <summary>
		''' Bit flags that can be combined. For example, 6 means photocell plus transponder, and a
		''' filter keeps an entry when the entry's flags And the filter are nonzero.
		''' </summary>
		Public Enum EnumFlag As Byte

			Aucun = 0
			Signet = 1
			Photocellule = 2
			Transpondeur = 4
			Tout = 7

		End Enum


		Public Sub New()

			DateHeure = DateTime.MinValue
			TailleImage = 0
			PositionImage = 0
			Transpondeur = 0
			Flag = 0

			Index = 0

		End Sub

		''' <summary>
		''' Builds the entry for a newly received image, where Position is the offset in the image
		''' file at which its bytes will be appended. Index is left at 0 for the caller to assign.
		''' </summary>
		Public Sub New(ByVal ImageRecue As Camera.ImageRecue, ByVal Position As Long, ByVal Transpondeur As Integer, ByVal Flag As EnumFlag)

			DateHeure = ImageRecue.DateHeure
			TailleImage = ImageRecue.Octets.Length
			PositionImage = Position
			Me.Transpondeur = Transpondeur
			Me.Flag = Flag

			Index = 0

		End Sub

		''' <summary>
		''' Builds an entry used only as a search key, so that BinarySearch can compare by time.
		''' </summary>
		Public Sub New(ByVal DateHeure As DateTime)

			Me.New()

			Me.DateHeure = DateHeure

		End Sub

		Public Sub New(ByVal Index As Integer)

			Me.New()

			Me.Index = Index

		End Sub

	End Class

	''' <summary>
	''' Orders entries by the chosen field and uses DateHeure to break ties. The DateHeure choice
	''' has no primary comparison, so it sorts by time alone. Descending order negates the whole
	''' result, tie-break included.
	''' </summary>
	Private Class EnregistrementComparer : Implements IComparer(Of Enregistrement)

		Public Enum EnumTriChamp

			Index
			DateHeure
			Transpondeur

		End Enum


		Private _TriChamp As EnumTriChamp
		Private _OrdreCroissant As Boolean

		Public Sub New(ByVal TriChamp As EnumTriChamp, ByVal OrdreCroissant As Boolean)

			_TriChamp = TriChamp
			_OrdreCroissant = OrdreCroissant

		End Sub


		Public Function Compare(ByVal x As Enregistrement, ByVal y As Enregistrement) As Integer Implements System.Collections.Generic.IComparer(Of Enregistrement).Compare

			Dim Comparaison As Integer = 0
			Select Case _TriChamp
				Case EnumTriChamp.Index
					If x.Index < y.Index Then
						Comparaison = -1
					ElseIf x.Index > y.Index Then
						Comparaison = 1
					Else
					End If
				Case EnumTriChamp.DateHeure
				Case EnumTriChamp.Transpondeur
					If x.Transpondeur < y.Transpondeur Then
						Comparaison = -1
					ElseIf x.Transpondeur > y.Transpondeur Then
						Comparaison = 1
					Else
					End If
			End Select
			If Comparaison = 0 Then
				If x.DateHeure < y.DateHeure Then
					Comparaison = -1
				ElseIf x.DateHeure > y.DateHeure Then
					Comparaison = 1
				Else
				End If
			End If
			If _OrdreCroissant = True Then
				Return Comparaison
			Else
				Return 0 - Comparaison
			End If

		End Function

	End Class

	''' <summary>
	''' One index entry is 8 bytes of ticks, 4 of image size, 8 of image position, 4 of transponder
	''' and 1 of flag, which makes 25 bytes. The read buffer holds 3000 entries, which is 75000
	''' bytes.
	''' </summary>
	Private Const TAILLE_DONNEES As Integer = 25
	Private Const TAILLE_BUFFER As Integer = TAILLE_DONNEES * 3000
	Private Const EXTENSION_FICHIER_IMAGE As String = ".dat"
	Private Const TAILLE_MEMOIRE_TAMPON As Integer = 2048

	Public Event EnregistrementsFiltresChange(ByVal Sender As Object, ByVal e As EventArgs)

	Private _FichierIndex As String = ""
	Private _FichierImage As String = ""
	Private _fsIndex As FileStream = Nothing
	Private _fsImage As FileStream = Nothing

	''' <summary>
	''' The list is ordered by time from position 1 onward. RechercherIndexEnregistrement relies on
	''' that order for its binary search.
	''' </summary>
	Private _Enregistrements As New List(Of Enregistrement)
	Private _IndexEnregistrement As Integer = 0

	Private _EnregistrementsFiltres As New List(Of Enregistrement)
	''' <summary>
	''' Defaults to all three flag bits. An entry whose flag is 0 therefore never appears in the
	''' filtered view.
	''' </summary>
	Private _Filtre As Byte = Enregistrement.EnumFlag.Tout
	Private _Tri As String = "DateHeure ASC"
	''' <summary>
	''' Ascending date comparer kept for the binary search in RechercherIndexEnregistrement, so that
	''' the search never depends on the user's display sort.
	''' </summary>
	Private _EnregistrementsDateHeureComparer As New EnregistrementComparer(EnregistrementComparer.EnumTriChamp.DateHeure, True)

	Private _Enregistrer As Boolean = False
	Private _EnregistrerSiPassage As Boolean = False
	Private _ImagesMemoireTampon As New List(Of Camera.ImageRecue)(TAILLE_MEMOIRE_TAMPON)
	Private _EnregistrementMemoireTampon As New List(Of EnregistrementMemoireTampon)
	''' <summary>
	''' Window sizes in milliseconds, applied with AddMilliseconds before and after each passage
	''' time.
	''' </summary>
	Private _MemoireTamponAvantPassage As Integer = 1000
	Private _MemoireTamponApresPassage As Integer = 1000
	''' <summary>
	''' Time of the next periodic check. It starts at MinValue, so the first batch of images
	''' received triggers a check.
	''' </summary>
	Private _VerifierMemoireTampon As DateTime = DateTime.MinValue


	Public ReadOnly Property EstOuvert As Boolean
		Get
			If _fsIndex IsNot Nothing AndAlso _fsImage IsNot Nothing Then
				Return True
			Else
				Return False
			End If
		End Get
	End Property

	Public ReadOnly Property DateHeureDebut() As DateTime
		Get
			' Position 0 is the synchronisation entry, so the first image is at position 1, and at
			' least two entries are needed for there to be an image.
			If _Enregistrements.Count > 1 Then
				Return _Enregistrements(1).DateHeure
			Else
				Return DateTime.MinValue
			End If
		End Get
	End Property

	Public ReadOnly Property DateHeureFin() As DateTime
		Get
			If _Enregistrements.Count > 1 Then
				Return _Enregistrements(_Enregistrements.Count - 1).DateHeure
			Else
				Return DateTime.MinValue
			End If
		End Get
	End Property

	Public Property DateHeureSynchronisation() As DateTime
		Get
			' A nonzero count converts to True, so the value exists as soon as the synchronisation
			' entry does.
			If _Enregistrements.Count Then
				Return _Enregistrements(0).DateHeure
			Else
				Return DateTime.MinValue
			End If
		End Get
		Set(ByVal Value As DateTime)
			' Changing the reference time rewrites entry 0 in place in the index file, so the
			' value persists across reopening.
			If _Enregistrements.Count Then
				_Enregistrements(0).DateHeure = Value
				If EstOuvert = True Then
					EcrireEnregistrement(_Enregistrements(0))
					RaiseEvent EnregistrementsFiltresChange(Me, New EventArgs)
				End If
			End If
		End Set
	End Property

	Public Property Enregistrer() As Boolean
		Get
			Return _Enregistrer
		End Get
		Set(ByVal Value As Boolean)
			_Enregistrer = Value
			If _Enregistrer = True Then
				' Resets the time of the next periodic check to a random delay from now.
				VerifierMemoireTampon(True)
			End If
		End Set
	End Property

	Public Property EnregistrerSiPassage() As Boolean
		Get
			Return _EnregistrerSiPassage
		End Get
		Set(ByVal Value As Boolean)
			_EnregistrerSiPassage = Value
			If _EnregistrerSiPassage = True Then
				VerifierMemoireTampon(True)
			End If
		End Set
	End Property

	Public ReadOnly Property NombreImages() As Integer
		Get
			If _Enregistrements.Count > 1 Then
				' The count excludes the synchronisation entry.
				Return _Enregistrements.Count - 1
			Else
				Return 0
			End If
		End Get
	End Property

	Public ReadOnly Property TailleFichier() As Long
		Get
			If _fsImage IsNot Nothing Then
				Return _fsImage.Length
			Else
				Return 0
			End If
		End Get
	End Property

	Public Property MemoireTamponAvantPassage() As Integer
		Get
			Return _MemoireTamponAvantPassage
		End Get
		Set(ByVal Value As Integer)
			_MemoireTamponAvantPassage = Value
		End Set
	End Property

	Public Property MemoireTamponApresPassage() As Integer
		Get
			Return _MemoireTamponApresPassage
		End Get
		Set(ByVal Value As Integer)
			_MemoireTamponApresPassage = Value
		End Set
	End Property

	Public Property Filtre() As Byte
		Get
			Return _Filtre
		End Get
		Set(ByVal Value As Byte)

			_Filtre = Value
			If EstOuvert = True Then
				' Rebuilds the filtered view from the whole list only while the files are open.
				' After a close, the new filter is used at the next load.
				LireEnregistrementsFiltres()
			End If

		End Set
	End Property

	Public Property Tri() As String
		Get
			Return _Tri
		End Get
		Set(ByVal Value As String)

			_Tri = Value
			' Sorts again at once, even while closed, and raises the change event.
			TrierEnregistrementsFiltres()

		End Set
	End Property

	Public ReadOnly Property NombreEnregistrementsFiltres() As Integer
		Get
			Return _EnregistrementsFiltres.Count
		End Get
	End Property

	Default Public ReadOnly Property EnregitrementFiltre(ByVal Index As Integer) As Enregistrement
		Get
			' An index at or past the end returns Nothing instead of throwing.
			If Index < _EnregistrementsFiltres.Count Then
				Return _EnregistrementsFiltres(Index)
			Else
				Return Nothing
			End If
		End Get
	End Property


	Public Sub Ouvrir(ByVal Fichier As String, ByVal Mode As FileMode)

		' Read buffer sized to a whole number of entries, so each read splits into complete
		' 25-byte entries.
		Dim Octets(TAILLE_BUFFER - 1) As Byte

		Try
			' Closes any previous files and clears all in-memory state first, so the lists hold
			' only the new file's entries.
			Fermer()
			_FichierIndex = Fichier
			_fsIndex = New FileStream(Fichier, Mode)
			' The image file shares the index file's path with only its extension changed, for
			' example course.idx and course.dat.
			_FichierImage = System.IO.Path.ChangeExtension(Fichier, EXTENSION_FICHIER_IMAGE)
			_fsImage = New FileStream(_FichierImage, Mode)
			_IndexEnregistrement = 0

			If _fsIndex.Length = 0 Then

				' Ajouter l'enregistrement de synchronisation à l'index.
				_Enregistrements.Add(New Enregistrement)
				' A new index starts with the synchronisation entry in slot 0, with its time at
				' MinValue, which means not yet synchronised.
				EcrireEnregistrement(_Enregistrements(0))
				_IndexEnregistrement += 1

			Else

				' Charger les enregistrements.
				If _fsIndex.Length Mod TAILLE_DONNEES = 0 Then

					' Reserves the list capacity in one step, so loading a large index does not
					' grow the list repeatedly.
					Dim Longueur As Integer = _fsIndex.Length \ TAILLE_DONNEES
					If Longueur > _Enregistrements.Capacity Then
						_Enregistrements.Capacity = Longueur
					End If

					Dim LongueurLue As Integer
					Do
						LongueurLue = _fsIndex.Read(Octets, 0, Octets.Length)
						If LongueurLue Then
							Dim Enregistrement As Enregistrement
							For i As Integer = 0 To LongueurLue - 1 Step TAILLE_DONNEES
								Enregistrement = New Enregistrement
								' Reverses the byte layout of EcrireEnregistrement. The ticks are
								' read back as local time, and each entry's Index follows its
								' order in the file.
								Enregistrement.DateHeure = New Date(BitConverter.ToInt64(Octets, i), DateTimeKind.Local)
								Enregistrement.TailleImage = BitConverter.ToInt32(Octets, i + 8)
								Enregistrement.PositionImage = BitConverter.ToInt64(Octets, i + 12)
								Enregistrement.Transpondeur = BitConverter.ToInt32(Octets, i + 20)
								Enregistrement.Flag = Octets(i + 24)
								Enregistrement.Index = _IndexEnregistrement
								_IndexEnregistrement += 1
								_Enregistrements.Add(Enregistrement)
								' The filtered view is built while loading, in file order, without
								' applying Tri.
								If (Enregistrement.Flag And _Filtre) Then
									_EnregistrementsFiltres.Add(Enregistrement)
								End If
							Next

						End If
					Loop While LongueurLue
				Else
					' A length that is not a multiple of 25 cannot be split into entries. The
					' catch below closes both files before rethrowing.
					Throw New InvalidDataException
				End If

			End If

		Catch ex As Exception
			' A refused file is not left half open.
			Fermer()
			Throw
		End Try

	End Sub

	Public Sub Fermer()

		' Clears the recording modes and both buffers as well as the files, so nothing pending is
		' carried over to the next file.
		_Enregistrements.Clear()
		_IndexEnregistrement = 0
		_EnregistrementsFiltres.Clear()
		_Enregistrer = False
		_EnregistrerSiPassage = False
		_ImagesMemoireTampon.Clear()
		_EnregistrementMemoireTampon.Clear()

		If _fsIndex IsNot Nothing Then
			_fsIndex.Close()
			_fsIndex.Dispose()
		End If
		If _fsImage IsNot Nothing Then
			_fsImage.Close()
			_fsImage.Dispose()
		End If
		_fsIndex = Nothing
		_fsImage = Nothing
		_FichierIndex = ""
		_FichierImage = ""

	End Sub

	Public Sub Renomer(ByVal Fichier As String)

		Try
			' The name comparison ignores case. Renaming a file to its own name in different case
			' does nothing.
			If EstOuvert = True AndAlso (String.Compare(Fichier, _FichierIndex, StringComparison.OrdinalIgnoreCase) <> 0) Then

				Dim FichierIndex As String = _FichierIndex
				Dim FichierImage As String = _FichierImage
				' Fermer clears the recording modes and buffers, so they are saved here and
				' restored after the reopen, and recording carries on with the renamed files.
				Dim Enregistrer As Boolean = _Enregistrer
				Dim EnregistrerSiPassage As Boolean = _EnregistrerSiPassage
				Dim ImageRecues As New List(Of Camera.ImageRecue)(_ImagesMemoireTampon.ToArray)
				Dim EnregistrementsMemoireTampon As New List(Of EnregistrementMemoireTampon)(_EnregistrementMemoireTampon.ToArray)
				Fermer()

				' Any existing files at the destination are deleted first, so that File.Move does
				' not fail because the target already exists.
				File.Delete(Fichier)
				File.Delete(System.IO.Path.ChangeExtension(Fichier, EXTENSION_FICHIER_IMAGE))

				File.Move(FichierIndex, Fichier)
				File.Move(FichierImage, System.IO.Path.ChangeExtension(Fichier, EXTENSION_FICHIER_IMAGE))
				Ouvrir(Fichier, FileMode.OpenOrCreate)

				_Enregistrer = Enregistrer
				_EnregistrerSiPassage = EnregistrerSiPassage
				_ImagesMemoireTampon.AddRange(ImageRecues)
				_EnregistrementMemoireTampon.AddRange(EnregistrementsMemoireTampon)

			End If
		Catch ex As Exception
			' Errors are logged and not rethrown. A failure after Fermer leaves the object closed.
			FormMain.EcrireException(ex, False)
		End Try

	End Sub

	Public Sub Supprimer()

		Try
			If EstOuvert = True Then

				' The paths are copied before Fermer, because Fermer blanks the fields.
				Dim FichierIndex As String = _FichierIndex
				Dim FichierImage As String = _FichierImage
				Fermer()

				File.Delete(FichierIndex)
				File.Delete(FichierImage)

			End If
		Catch ex As Exception
			FormMain.EcrireException(ex, False)
		End Try

	End Sub

	Public Sub EnregistrerImagesRecues(ByVal ImagesRecues() As Camera.ImageRecue)

		Try
			If EstOuvert = True Then

				' Traitement normal ou photocellule.
				If _Enregistrer = True Then

					' Décoder l'image et ajouter un enregistrement à l'index.
					For i As Integer = 0 To ImagesRecues.Length - 1
						' In continuous mode every received image is appended, with no flag.
						EcrireImage(ImagesRecues(i))
					Next

				ElseIf _EnregistrerSiPassage = True Then

					' Limiter grossièrement la quantité en mémoire tampon.
					If _ImagesMemoireTampon.Count + ImagesRecues.Length > TAILLE_MEMOIRE_TAMPON Then
						' Rough cap: when the new batch would overflow the 2048-image buffer, the
						' oldest images are dropped so that only the newest 256 are kept before
						' the batch is added.
						_ImagesMemoireTampon.RemoveRange(0, _ImagesMemoireTampon.Count - 256)
					End If

					' Ajouter les images à la mémoire tampon.
					_ImagesMemoireTampon.AddRange(ImagesRecues)

					' Vider la mémoire tampon en vérifiant les passages.
					If _EnregistrementMemoireTampon.Count Then

						' Only the oldest pending passage is handled per call. For example, a
						' passage at 10:00:00.000 with 1000 ms on each side gives a window from
						' 09:59:59.000 to 10:00:01.000.
						Dim DateHeure As DateTime = _EnregistrementMemoireTampon(0).DateHeure
						Dim DateHeureDebut As DateTime = DateHeure.AddMilliseconds(-_MemoireTamponAvantPassage)
						Dim DateHeureFin As DateTime = DateHeure.AddMilliseconds(_MemoireTamponApresPassage)
						' Nothing is saved until the last received image reaches the end of the
						' window, so that the images after the passage are already in the buffer.
						If ImagesRecues.Last.DateHeure >= DateHeureFin Then

							' Trouver les index des images à sauvegarder.
							Dim IndexDebut As Integer
							Dim IndexImage As Integer
							Dim IndexFin As Integer
							Dim IndexEnregistrement As Integer
							Dim Ecart As TimeSpan
							Dim EcartMin As TimeSpan

							' Déterminer si l'image avant passage doit être sauvegardée,
							' sinon l'image de passage sera sauvegardée en premier.
							IndexEnregistrement = RechercherIndexEnregistrement(DateHeure, False)
							If IndexEnregistrement <> -1 Then
								Ecart = _Enregistrements(IndexEnregistrement).DateHeure.Subtract(DateHeure)
								If Ecart < TimeSpan.Zero Then
									Ecart = Ecart.Negate
								End If
							Else
								Ecart = TimeSpan.MaxValue
							End If
							EcartMin = _ImagesMemoireTampon(0).DateHeure.Subtract(DateHeure)
							If EcartMin < TimeSpan.Zero Then
								EcartMin = EcartMin.Negate
							End If
							If Ecart < EcartMin Then
								' Un signet ou une photocellule (transpondeur 0) garde le transpondeur déjà enregistré.
								If _EnregistrementMemoireTampon(0).Transpondeur <> 0 Then
									' The flags are merged with Or, so an entry already marked
									' keeps its earlier bits and gains the new ones.
									_Enregistrements(IndexEnregistrement).Transpondeur = _EnregistrementMemoireTampon(0).Transpondeur
								End If
								_Enregistrements(IndexEnregistrement).Flag = _Enregistrements(IndexEnregistrement).Flag Or _EnregistrementMemoireTampon(0).Flag
								EcrireEnregistrement(_Enregistrements(IndexEnregistrement))

								' Commencer par l'image après passage.
								IndexEnregistrement = RechercherIndexEnregistrement(DateHeureFin, False)
								' Checks whether the end of the window is also already covered by
								' written entries. If it is, no buffered image is saved and the
								' buffer is kept.
								Ecart = _Enregistrements(IndexEnregistrement).DateHeure.Subtract(DateHeureFin)
								If Ecart < TimeSpan.Zero Then
									Ecart = Ecart.Negate
								End If
								IndexFin = ObtenirIndexEcartMemoireTampon(DateHeureFin)
								EcartMin = _ImagesMemoireTampon(IndexFin).DateHeure.Subtract(DateHeureFin)
								If EcartMin < TimeSpan.Zero Then
									EcartMin = EcartMin.Negate
								End If

								' Utilisation de l'index d'enregistrement pour dire "Pas d'image de passage".
								IndexEnregistrement = -1
								IndexDebut = 0
								If Ecart < EcartMin Then
									' Pas image après passage.
									IndexFin = -1
								End If
							Else
								' Image de passage.
								IndexEnregistrement = ObtenirIndexEcartMemoireTampon(DateHeure)
								' All three positions come from a nearest-time scan of the buffer.
								' The image nearest the passage time is written with the passage's
								' transponder and flag.
								IndexDebut = ObtenirIndexEcartMemoireTampon(DateHeureDebut)
								IndexFin = ObtenirIndexEcartMemoireTampon(DateHeureFin)
							End If

							' Sauver les images de la mémoire tampon.
							For IndexImage = IndexDebut To IndexFin
								' When IndexFin is -1 the loop body never runs.
								' IndexEnregistrement is -1 in the already-saved case, so no
								' buffered image is tagged.
								If IndexImage <> IndexEnregistrement Then
									EcrireImage(_ImagesMemoireTampon(IndexImage))
								Else
									' Image de passage.
									EcrireImage(_ImagesMemoireTampon(IndexImage), _EnregistrementMemoireTampon(0).Transpondeur, _EnregistrementMemoireTampon(0).Flag)
								End If
							Next

							' Retirer les enregistrements et images traités de la mémoire tampon.
							_EnregistrementMemoireTampon.RemoveAt(0)
							' Buffered images before IndexDebut are removed along with the saved
							' ones, so they are discarded and not written.
							If IndexFin <> -1 Then
								_ImagesMemoireTampon.RemoveRange(0, IndexFin + 1)
							End If

						End If

					End If

				End If

				' Vérifier la répartition de la mémoire tampon sur le temps.
				If _VerifierMemoireTampon < DateTime.Now Then
					' Runs a periodic check whenever the scheduled time has passed. If the check
					' fails, the whole process terminates.
					VerifierMemoireTampon(False)
				End If

			End If
		Catch ex As Exception
			FormMain.EcrireException(ex, False)
		End Try

	End Sub

	Private Sub EcrireImage(ByVal ImageRecue As Camera.ImageRecue, Optional ByVal Transpondeur As Integer = 0, Optional ByVal Flag As Enregistrement.EnumFlag = Enregistrement.EnumFlag.Aucun)

		' Seeks to the end every time, because RechercherImage moves the shared stream position
		' when it reads.
		_fsImage.Seek(0, SeekOrigin.End)
		Dim Enregistrement As New Enregistrement(ImageRecue, _fsImage.Position, Transpondeur, Flag)
		Enregistrement.Index = _IndexEnregistrement
		_IndexEnregistrement += 1
		_Enregistrements.Add(Enregistrement)
		' The index entry is written before the image bytes. The position was taken at the end of
		' the file, so the bytes land exactly where the entry points.
		EcrireEnregistrement(Enregistrement)
		_fsImage.Write(ImageRecue.Octets, 0, ImageRecue.Octets.Length)

	End Sub

	Private Sub EcrireEnregistrement(ByVal Enregistrement As Enregistrement)

		Dim Octets(TAILLE_DONNEES - 1) As Byte

		Try
			Array.Copy(BitConverter.GetBytes(Enregistrement.DateHeure.Ticks), 0, Octets, 0, 8)
			Array.Copy(BitConverter.GetBytes(Enregistrement.TailleImage), 0, Octets, 8, 4)
			Array.Copy(BitConverter.GetBytes(Enregistrement.PositionImage), 0, Octets, 12, 8)
			Array.Copy(BitConverter.GetBytes(Enregistrement.Transpondeur), 0, Octets, 20, 4)
			Octets(24) = Enregistrement.Flag
			' Writing at Index * 25 overwrites an existing entry in place, and writing at the next
			' slot number extends the file by one entry.
			_fsIndex.Seek(Enregistrement.Index * TAILLE_DONNEES, SeekOrigin.Begin)
			_fsIndex.Write(Octets, 0, Octets.Length)

			' Mettre à jour l'index des enregistrements filtrés.
			Dim IndexEnregistrement As Integer = RechercherIndexEnregistrementFiltres(Enregistrement.Index)
			If IndexEnregistrement >= 0 Then
				If (Enregistrement.Flag And _Filtre) = 0 Then
					_EnregistrementsFiltres.RemoveAt(IndexEnregistrement)
					RaiseEvent EnregistrementsFiltresChange(Me, New EventArgs)
				End If
			Else
				If (Enregistrement.Flag And _Filtre) Then
					_EnregistrementsFiltres.Add(Enregistrement)
					TrierEnregistrementsFiltres()
				End If
			End If

		Catch ex As Exception
			' Write errors are only logged, so callers carry on as if the write succeeded.
			FormMain.EcrireException(ex, False)
		End Try

	End Sub

	Public Sub EnregistrerMemoireTampon(ByVal Temps As TimeSpan, ByVal Transpondeur As Integer, ByVal Flag As Enregistrement.EnumFlag)

		' Turns a time relative to the reference into a clock time. If there is no reference yet,
		' one is set so that the passage maps to now. For example, Temps 00:05:00 at 10:05:00 sets
		' the reference to 10:00:00 and the passage to 10:05:00.
		If DateHeureSynchronisation = DateTime.MinValue Then
			DateHeureSynchronisation = DateTime.Now.Subtract(Temps)
		End If
		EnregistrerMemoireTampon(DateHeureSynchronisation.Add(Temps), Transpondeur, Flag)

	End Sub

	Public Sub EnregistrerMemoireTampon(ByVal DateHeure As DateTime, ByVal Transpondeur As Integer, ByVal Flag As Enregistrement.EnumFlag)

		' Passages are queued only in passage mode with the files open. In any other state they
		' are silently ignored.
		If EstOuvert = True AndAlso _EnregistrerSiPassage = True Then

			If DateHeureSynchronisation = DateTime.MinValue Then
				' The first passage becomes the reference time when none is set yet, and it is
				' written to entry 0.
				DateHeureSynchronisation = DateHeure
			End If
			_EnregistrementMemoireTampon.Add(New EnregistrementMemoireTampon(DateHeure, Transpondeur, Flag))

		End If

	End Sub

	''' <summary>
	''' Returns the buffered image nearest in time, or -1 when the buffer is empty. The scan stops
	''' as soon as the gap stops shrinking, which assumes the images are in ascending time. On equal
	''' gaps the earlier image wins.
	''' </summary>
	Private Function ObtenirIndexEcartMemoireTampon(ByVal DateHeure As DateTime) As Integer

		Dim Ecart As TimeSpan
		Dim EcartMin As TimeSpan = TimeSpan.MaxValue
		Dim IndexEcartMin As Integer = -1
		For i As Integer = 0 To _ImagesMemoireTampon.Count - 1
			Ecart = _ImagesMemoireTampon(i).DateHeure.Subtract(DateHeure)
			If Ecart < TimeSpan.Zero Then
				Ecart = Ecart.Negate
			End If
			If Ecart < EcartMin Then
				EcartMin = Ecart
				IndexEcartMin = i
			Else
				Exit For
			End If
		Next
		Return IndexEcartMin

	End Function

	Private Sub LireEnregistrementsFiltres()

		_EnregistrementsFiltres.Clear()
		' A filter of 0 leaves the view empty. The synchronisation entry at position 0 is skipped.
		If _Filtre Then
			For i As Integer = 1 To _Enregistrements.Count - 1
				If (_Enregistrements(i).Flag And _Filtre) Then
					_EnregistrementsFiltres.Add(_Enregistrements(i))
				End If
			Next
		End If
		RaiseEvent EnregistrementsFiltresChange(Me, New EventArgs)

	End Sub

	Private Sub TrierEnregistrementsFiltres()

		Dim TriChamp As EnregistrementComparer.EnumTriChamp
		Dim Croissant As Boolean

		' Parses the sort text with case-sensitive Contains. For example, "Transpondeur DESC"
		' sorts by transponder, newest first within each equal transponder. Any text without a
		' known field name sorts by time.
		If _Tri.Contains("DESC") Then
			Croissant = False
		Else
			Croissant = True
		End If
		If _Tri.Contains("Index") Then
			TriChamp = EnregistrementComparer.EnumTriChamp.Index
		ElseIf _Tri.Contains("Transpondeur") Then
			TriChamp = EnregistrementComparer.EnumTriChamp.Transpondeur
		Else
			TriChamp = EnregistrementComparer.EnumTriChamp.DateHeure
		End If
		_EnregistrementsFiltres.Sort(New EnregistrementComparer(TriChamp, Croissant))
		RaiseEvent EnregistrementsFiltresChange(Me, New EventArgs)

	End Sub

	Public Sub AjouterSignet()

		If _Enregistrer = True Then
			' Modifier l'enregistrement (ajouter l'indicateur de signet)
			If _IndexEnregistrement > 1 Then
				' Marks the most recently written image. The value must be above 1, because slot 0
				' is the synchronisation entry.
				ModifierSignet(_IndexEnregistrement - 1, Enregistrement.EnumFlag.Signet)
			End If
		ElseIf _EnregistrerSiPassage = True Then
			' Does nothing while the buffer is empty, because there is no image time to attach the
			' bookmark to.
			If _ImagesMemoireTampon.Count Then
				' Obtenir la date de la dernière image.
				' Ajouter l'enregistrement à la mémoire tampon au cas où il y aurait une photocellule après le passage du signet.
				Dim DateHeure As DateTime = _ImagesMemoireTampon(_ImagesMemoireTampon.Count - 1).DateHeure
				EnregistrerMemoireTampon(DateHeure, 0, Enregistrement.EnumFlag.Signet)
			End If
		End If

	End Sub

	Public Sub ModifierSignet(ByVal Index As Integer, ByVal Flag As Enregistrement.EnumFlag)

		If EstOuvert = True Then
			If Index > 0 AndAlso Index < _Enregistrements.Count Then
				' A nonzero flag adds its bits to those already set. A flag of 0 clears every bit,
				' which removes the entry from any filtered view.
				If Flag Then
					_Enregistrements(Index).Flag = _Enregistrements(Index).Flag Or Flag
				Else
					_Enregistrements(Index).Flag = 0
				End If
				EcrireEnregistrement(_Enregistrements(Index))
			End If
		End If

	End Sub

	''' <summary>
	''' Binary search over positions 1 and up. A missing time gives the complement of the insertion
	''' point, and the closer of the two neighbours is then chosen. For example, with images at 10.0
	''' s and 10.4 s, searching 10.3 s gives insertion point 2, and since 0.3 is not less than 0.1,
	''' position 2 is returned. Returns -1 when there are no images. An exact search for a missing
	''' time returns a negative value.
	''' </summary>
	Private Function RechercherIndexEnregistrement(ByVal DateHeure As DateTime, ByVal RechercheExacte As Boolean) As Integer

		If _Enregistrements.Count > 1 Then
			Dim Index As Integer = _Enregistrements.BinarySearch(1, _Enregistrements.Count - 1, New Enregistrement(DateHeure), _EnregistrementsDateHeureComparer)
			If Index < 0 Then
				' Obtenir l'index du plus proche.
				If RechercheExacte = False Then
					Index = Not Index
					' An insertion point past the end clamps to the last image.
					If Index = _Enregistrements.Count Then
						Index -= 1
					ElseIf Index Then
						If (DateHeure.Subtract(_Enregistrements(Index - 1).DateHeure) < (_Enregistrements(Index).DateHeure.Subtract(DateHeure))) Then
							Index -= 1
						End If
					End If
				End If
			End If
			If Index = 0 Then
				Index = 1
			End If
			Return Index
		Else
			Return -1
		End If

	End Function

	''' <summary>
	''' Linear scan mapping an entry's file index to its position in the filtered view, or -1 when
	''' it is absent.
	''' </summary>
	Private Function RechercherIndexEnregistrementFiltres(ByVal Index As Integer) As Integer

		For i As Integer = 0 To _EnregistrementsFiltres.Count - 1
			If _EnregistrementsFiltres(i).Index = Index Then
				Return i
			End If
		Next
		Return -1

	End Function

	''' <summary>
	''' Requires an exact time match. A time between two images gives -1.
	''' </summary>
	Public Function RechercherIndexEnregistrementFiltres(ByVal DateHeure As DateTime) As Integer

		For i As Integer = 0 To _EnregistrementsFiltres.Count - 1
			If _EnregistrementsFiltres(i).DateHeure = DateHeure Then
				Return i
			End If
		Next
		Return -1

	End Function

	Public Function RechercherImage(ByVal DateHeure As DateTime) As Recherche

		Dim Index As Integer = RechercherIndexEnregistrement(DateHeure, False)
		' A positive value means an image entry was found. The -1 from an empty index returns
		' Nothing.
		If Index > 0 Then
			Return RechercherImage(Index)
		Else
			Return Nothing
		End If

	End Function

	Public Function RechercherImage(ByVal Temps As TimeSpan) As Recherche

		If _Enregistrements.Count > 1 Then
			' Same reference as ObtenirTempsEcoule: the first image when not synchronised.
			Return RechercherImage(If(DateHeureSynchronisation <> DateTime.MinValue, DateHeureSynchronisation, DateHeureDebut).Add(Temps))
		Else
			' Uses the same reference as ObtenirTempsEcoule, so the elapsed time shown for a
			' result can be passed back here to find the same image.
			Return Nothing
		End If

	End Function

	Public Function RechercherImage(ByVal Index As Integer) As Recherche

		Try
			If EstOuvert = True AndAlso _Enregistrements.Count > 1 Then

				' Valider l'index de l'enregistrement.
				If Index < 1 Then
					' Out-of-range indexes are clamped to the first or last image instead of being
					' refused.
					Index = 1
				ElseIf Index > _Enregistrements.Count - 1 Then
					Index = _Enregistrements.Count - 1
				End If

				' Rechercher l'image en évitant de bloquer l'enregistrement.
				If EstOuvert = True Then
					' Reads TailleImage bytes at the stored offset. A short read, for example at a
					' truncated image file, returns Nothing.
					_fsImage.Position = _Enregistrements(Index).PositionImage
					Dim Octets(_Enregistrements(Index).TailleImage - 1) As Byte
					If _fsImage.Read(Octets, 0, Octets.Length) = Octets.Length Then
						Dim DateHeure As DateTime = _Enregistrements(Index).DateHeure
						Dim TempsEcoule As TimeSpan = ObtenirTempsEcoule(DateHeure)
						Return New Recherche(DateHeure, TempsEcoule, Index, Octets)
					End If
				End If

			End If
		Catch ex As Exception
			FormMain.EcrireException(ex, False)
		End Try
		Return Nothing

	End Function

	Public Function ObtenirTempsEcoule(ByVal DateHeure As DateTime) As TimeSpan

		Dim HeureDebut As DateTime
		' Elapsed time is measured from the synchronisation time when one is set, and otherwise
		' from the first image. For example, a reference of 10:00:00 and an image at 10:02:30.5
		' give 00:02:30.5.
		If DateHeureSynchronisation <> DateTime.MinValue Then
			HeureDebut = DateHeureSynchronisation
		Else
			HeureDebut = DateHeureDebut
		End If
		Dim TempsEcoule As TimeSpan
		If DateHeure <> DateTime.MinValue AndAlso HeureDebut <> DateTime.MinValue Then
			TempsEcoule = DateHeure.Subtract(HeureDebut)
		Else
			TempsEcoule = TimeSpan.Zero
		End If
		Return TempsEcoule

	End Function


	' Cette fonction permet de vérifier si l'utilisateur est bien un utilisateur enregistré
	Private Sub VerifierMemoireTampon(ByVal Initialiser As Boolean)

		' With Initialiser True this only schedules the next run. Otherwise it fills the
		' ModuleDris structure, calls DDProtCheck32, and ends the process with End on a nonzero
		' result, a nonzero ret_code or an sdsn other than the expected value.
		Dim rand As New System.Random()
		Dim StructDris As New ModuleDris.StructDris

		If Initialiser = False Then

			'Remplissage de la structure avec des caracteres aleatoires
			ModuleDris.RandomSet(StructDris)

			StructDris.header1 = Asc("D")
			StructDris.header2 = Asc("R")
			StructDris.header3 = Asc("I")
			StructDris.header4 = Asc("S")

			' taille Struct
			StructDris.size = Marshal.SizeOf(StructDris)
			' Définit la fonction que va executer DDCHECK32
			StructDris.myfunction = 1
			' Définit le comportement de DDCHECK32
			StructDris.flags = 129
			'Nom de licence
			ModuleDris.SetAltLicenceName(StructDris, My.Application.Info.AssemblyName)

			' Appel à DDCHECK32, qui se charge de faire le calcul et les contrôles
			If ModuleDris.DDProtCheck32(StructDris, Nothing) <> 0 OrElse StructDris.ret_code <> 0 OrElse StructDris.sdsn <> 11087 Then
				End
			End If

		End If

		' The next check comes after a random 5 to 15 minutes, because the upper bound of
		' Random.Next is exclusive.
		_VerifierMemoireTampon = DateTime.Now.AddMinutes(rand.Next(5, 16))

	End Sub


End Class
