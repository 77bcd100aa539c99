Imports System.Runtime.InteropServices

''' <summary>
''' Vérification de la licence par le dongle. DDProtCheck32 est la bibliothèque native du dongle :
''' sans elle ou sans dongle, la vérification échoue (ret_code différent de 0).
''' </summary>
Module ModuleDris

    ''' <summary>
    ''' Code rendu quand la bibliothèque du dongle ne répond pas : aucun dongle.
    ''' </summary>
    Private Const CODE_AUCUN_DONGLE As Integer = 1

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure StructDris
        Public header1 As Integer
        Public header2 As Integer
        Public header3 As Integer
        Public header4 As Integer
        Public size As Integer
        Public myfunction As Integer
        Public flags As Integer
        Public ret_code As Integer
        Public sdsn As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=256)> _
        Public alt_licence_name As Byte()
    End Structure

    Public Dris As StructDris
    Public NomDongle As String = ""

    Private Declare Function DDProtCheck32Natif Lib "DDProtCheck32.dll" Alias "DDProtCheck32" (ByRef Dris As StructDris, ByVal Donnees As Object) As Integer

    ''' <summary>
    ''' Appelle la bibliothèque du dongle ; absente, elle répond comme sans dongle.
    ''' </summary>
    Public Function DDProtCheck32(ByRef Dris As StructDris, ByVal Donnees As Object) As Integer
        Try
            Return DDProtCheck32Natif(Dris, Donnees)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            Return CODE_AUCUN_DONGLE
        End Try
    End Function

    ''' <summary>
    ''' Remplit la structure de valeurs aléatoires.
    ''' </summary>
    Public Sub RandomSet(ByRef Dris As StructDris)
        Dim rand As New System.Random()

        Dris.header1 = rand.Next()
        Dris.header2 = rand.Next()
        Dris.header3 = rand.Next()
        Dris.header4 = rand.Next()
        Dris.size = rand.Next()
        Dris.myfunction = rand.Next()
        Dris.flags = rand.Next()
        Dris.ret_code = rand.Next()
        Dris.sdsn = rand.Next()
        Dris.alt_licence_name = New Byte(255) {}
        rand.NextBytes(Dris.alt_licence_name)
    End Sub

    ''' <summary>
    ''' Nom de licence à vérifier, terminé par un zéro.
    ''' </summary>
    Public Sub SetAltLicenceName(ByRef Dris As StructDris, ByVal Nom As String)
        Dim Octets As Byte() = System.Text.Encoding.ASCII.GetBytes(Nom)

        Dris.alt_licence_name = New Byte(255) {}
        Array.Copy(Octets, Dris.alt_licence_name, Math.Min(Octets.Length, 255))
    End Sub

    ''' <summary>
    ''' Vérifie le dongle et met à jour Dris et NomDongle. Rend le code de la vérification.
    ''' </summary>
    Public Function Verifier(ByVal Initialiser As Boolean) As Integer
        Dim Resultat As Integer

        If Initialiser Then NomDongle = ""
        RandomSet(Dris)
        Dris.header1 = Asc("D")
        Dris.header2 = Asc("R")
        Dris.header3 = Asc("I")
        Dris.header4 = Asc("S")
        Dris.size = Marshal.SizeOf(Dris)
        Dris.myfunction = 1
        Dris.flags = 129
        SetAltLicenceName(Dris, My.Application.Info.AssemblyName)

        Resultat = DDProtCheck32(Dris, Nothing)
        If Resultat <> 0 Then Dris.ret_code = Resultat

        If Dris.ret_code = 0 AndAlso Dris.sdsn = 11087 Then
            NomDongle = My.Application.Info.CompanyName
        Else
            If Dris.ret_code = 0 Then Dris.ret_code = CODE_AUCUN_DONGLE
            NomDongle = ""
        End If

        Return Dris.ret_code
    End Function

End Module
