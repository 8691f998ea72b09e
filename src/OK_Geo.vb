Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' The suite's shared globals, the download routine, the one-way digest of the licence check and
''' the start of the program.
''' </summary>
Module OK_Geo
    Public CartellaOK_Geo As String
    Public CartellaOK_GeoRISORSE As String
    Public FileRemoto As String
    Public FileLocale As String
    Public ModuloDaAttivare As String
    Public AggAuto As Integer
    Public Prosigle As String
    Public CollegiTXT As String
    Public Collegi As Object
    Public AlboSplit As Object
    Public Qualita As String
    Public CartellaEstratti As String
    Public DaCriptare As String
    Public Criptato As String

    Sub Main()
        ImpostaCartelle()
        Application.EnableVisualStyles()
        CaricaCartellaDefaultDocfa()
        CaricaDocfa()
        Form6.ShowDialog()
        Application.Run(Form1)
    End Sub

    ''' <summary>
    ''' Sets the suite's folders and makes those that the start, the update check and the
    ''' technicians' archive write in.
    ''' </summary>
    Sub ImpostaCartelle()
        CartellaOK_Geo = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\OK_GEO"
        CartellaOK_GeoRISORSE = CartellaOK_Geo & "\risorse"
        PercorsoWindows = Environment.GetFolderPath(Environment.SpecialFolder.Windows)
        Directory.CreateDirectory(CartellaOK_Geo & "\TEMP")
        Directory.CreateDirectory(CartellaOK_Geo & "\tempdocfa")
        Directory.CreateDirectory(CartellaOK_GeoRISORSE)
    End Sub

    ''' <summary>
    ''' Brings FileRemoto into FileLocale, making its folder as Windows does. A failed download
    ''' leaves no file and does not stop the caller, which checks for the file afterwards.
    ''' </summary>
    Public Sub DownLoadDiretto()
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(FileLocale.Replace("\"c, Path.DirectorySeparatorChar)))
            My.Computer.Network.DownloadFile(FileRemoto, FileLocale, "", "", False, 100000, True)
        Catch ex As Exception
            If File.Exists(FileLocale) Then File.Delete(FileLocale)
        End Try
    End Sub

    ''' <summary>
    ''' One-way digest of DaCriptare into Criptato, as hexadecimal text.
    ''' </summary>
    Public Sub Criptare()
        Using Sha As SHA256 = SHA256.Create()
            Criptato = BitConverter.ToString(Sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(DaCriptare))).Replace("-", "")
        End Using
    End Sub
End Module
