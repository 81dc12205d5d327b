' Stand-in for Windows Script Host's IWshRuntimeLibrary (COM), which this machine lacks.
' It holds only the members IU_main.AjoutIcone calls: the desktop folder and a shortcut
' (.lnk, Shell Link format) written with its target.
Imports System.IO
Imports System.Text

Namespace IWshRuntimeLibrary

    Public Class WshShell
        Public ReadOnly Property SpecialFolders As IWshCollection
            Get
                Return New IWshCollection()
            End Get
        End Property

        Public Function CreateShortcut(PathLink As String) As Object
            Return New WshShortcut(PathLink)
        End Function
    End Class

    Public Class IWshCollection
        ''' <summary>Dossier spécial de la machine ("Desktop", "MyDocuments"...).</summary>
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                If CStr(Index) = "Desktop" Then Return Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
                Return Environment.GetFolderPath(CType([Enum].Parse(GetType(Environment.SpecialFolder), CStr(Index)), Environment.SpecialFolder))
            End Get
        End Property
    End Class

    Public Class WshShortcut
        Public Property FullName As String
        Public Property TargetPath As String

        Public Sub New(chemin As String)
            FullName = chemin
        End Sub

        ''' <summary>Ecrit le raccourci : en-tête Shell Link, puis LinkInfo avec le chemin local de la cible.</summary>
        Public Sub Save()
            Dim cible As Byte() = Encoding.Default.GetBytes(TargetPath & vbNullChar)
            Dim flux As New MemoryStream()
            Dim w As New BinaryWriter(flux)
            w.Write(&H4C)
            w.Write(New Guid("00021401-0000-0000-C000-000000000046").ToByteArray())
            w.Write(&H2)                ' HasLinkInfo
            w.Write(&H20)               ' FILE_ATTRIBUTE_ARCHIVE
            w.Write(New Byte(31) {})    ' dates, taille, icône
            w.Write(1)                  ' SW_SHOWNORMAL
            w.Write(New Byte(11) {})    ' raccourci clavier, réservés
            ' LinkInfo : en-tête (28), VolumeID (17), LocalBasePath, CommonPathSuffix
            w.Write(28 + 17 + cible.Length + 1)
            w.Write(28)
            w.Write(1)                  ' VolumeIDAndLocalBasePath
            w.Write(28)
            w.Write(28 + 17)
            w.Write(0)
            w.Write(28 + 17 + cible.Length)
            w.Write(17)
            w.Write(3)                  ' DRIVE_FIXED
            w.Write(0)
            w.Write(16)
            w.Write(CByte(0))
            w.Write(cible)
            w.Write(CByte(0))
            w.Write(0)                  ' TerminalBlock
            File.WriteAllBytes(FullName, flux.ToArray())
        End Sub
    End Class

End Namespace
