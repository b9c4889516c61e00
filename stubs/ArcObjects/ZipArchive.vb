' Stand-in for the host GIS's API: ESRI.ArcGIS.esriSystem zip archives, handed on to System.IO.Compression.
Namespace ESRI.ArcGIS.esriSystem

    Public Interface IEnumBSTR
        Function [Next]() As String
        Sub Reset()
    End Interface

    Public Interface IZipArchive
        Sub CreateArchive(ByVal path As String)
        Sub OpenArchive(ByVal path As String)
        Sub AddFile(ByVal path As String)
        Function GetFileNames() As IEnumBSTR
        Sub ExtractFile(ByVal entryName As String, ByVal folder As String)
        Sub CloseArchive()
    End Interface

    ''' <summary>A zip file: CreateArchive overwrites, AddFile stores a file under its own name at the root,
    ''' ExtractFile writes an entry below a folder keeping its relative path.</summary>
    Public Class ZipArchive
        Implements IZipArchive
        Private m_zip As System.IO.Compression.ZipArchive

        Public Sub CreateArchive(ByVal path As String) Implements IZipArchive.CreateArchive
            m_zip = New System.IO.Compression.ZipArchive(System.IO.File.Create(path), System.IO.Compression.ZipArchiveMode.Create)
        End Sub

        Public Sub OpenArchive(ByVal path As String) Implements IZipArchive.OpenArchive
            m_zip = New System.IO.Compression.ZipArchive(System.IO.File.OpenRead(path), System.IO.Compression.ZipArchiveMode.Read)
        End Sub

        Public Sub AddFile(ByVal path As String) Implements IZipArchive.AddFile
            Using pOut = m_zip.CreateEntry(System.IO.Path.GetFileName(path)).Open(), pIn = System.IO.File.OpenRead(path)
                pIn.CopyTo(pOut)
            End Using
        End Sub

        Public Function GetFileNames() As IEnumBSTR Implements IZipArchive.GetFileNames
            Dim pNames As New List(Of String)
            For Each pEntry In m_zip.Entries
                pNames.Add(pEntry.FullName)
            Next
            Return New EnumBSTR(pNames)
        End Function

        Public Sub ExtractFile(ByVal entryName As String, ByVal folder As String) Implements IZipArchive.ExtractFile
            Dim pTarget = System.IO.Path.Combine(folder, entryName)
            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(pTarget))
            Using pIn = m_zip.GetEntry(entryName).Open(), pOut = System.IO.File.Create(pTarget)
                pIn.CopyTo(pOut)
            End Using
        End Sub

        Public Sub CloseArchive() Implements IZipArchive.CloseArchive
            m_zip.Dispose()
            m_zip = Nothing
        End Sub
    End Class

    Public Class EnumBSTR
        Implements IEnumBSTR
        Private ReadOnly m_items As List(Of String)
        Private m_index As Integer

        Public Sub New(ByVal items As List(Of String))
            m_items = items
        End Sub

        Public Function [Next]() As String Implements IEnumBSTR.Next
            If m_index >= m_items.Count Then Return Nothing
            m_index += 1
            Return m_items(m_index - 1)
        End Function

        Public Sub Reset() Implements IEnumBSTR.Reset
            m_index = 0
        End Sub
    End Class

End Namespace
