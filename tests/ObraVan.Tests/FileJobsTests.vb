Imports System.IO

''' <summary>
''' The file utilities the front end creates: SSZip, SSFile.
''' </summary>
Public Class FileJobsTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own folder under a fresh
    ''' GUID and never sees another test's files.
    ''' </summary>
    Private ReadOnly mFolder As String = Path.Combine(Path.GetTempPath(), "ObraVanTests_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(mFolder)
    End Sub

    <Fact>
    Public Sub SSZip_ZipsEachExistingFileOfTheCollectionAndCountsEveryName()
        File.WriteAllText(Path.Combine(mFolder, "a.txt"), "alpha")
        File.WriteAllText(Path.Combine(mFolder, "b.txt"), "beta")
        ' The names go in a Microsoft.VisualBasic.Collection, and the middle one names a file that
        ' was never written.
        Dim names As New Microsoft.VisualBasic.Collection
        names.Add(Path.Combine(mFolder, "a.txt"))
        names.Add(Path.Combine(mFolder, "missing.txt"))
        names.Add(Path.Combine(mFolder, "b.txt"))
        Dim zipName = Path.Combine(mFolder, "out.zip")

        Dim zip As Object = CreateObject("ObraVan.SSZip")
        ' The result counts all three names, the missing one included, while the archive checked
        ' below holds only the two files that exist.
        Assert.Equal(3, CInt(zip.CreateZipFile(zipName, names)))

        Using z As New ICSharpCode.SharpZipLib.Zip.ZipFile(zipName)
            Assert.Equal(2L, z.Count)
            ' Entries are looked up by bare file name, so "b.txt" is found with no folder path in
            ' front of it.
            Using r As New StreamReader(z.GetInputStream(z.GetEntry("b.txt")))
                Assert.Equal("beta", r.ReadToEnd())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SSFile_CopiesRenamesAndDeletes()
        Dim source = Path.Combine(mFolder, "src.txt")
        File.WriteAllText(source, "data")
        Dim f As Object = CreateObject("ObraVan.SSFile")
        f.FullPathAndName = source
        Assert.Equal("src.txt", CStr(f.Name))

        Assert.Equal(1, CInt(f.CopyFile(Path.Combine(mFolder, "copy.txt"), True)))
        ' Rename moves the object's own file away, so Exists then reports False while the data
        ' sits under renamed.txt.
        Assert.Equal(1, CInt(f.Rename("renamed.txt", True)))
        Assert.False(CBool(f.Exists))
        Assert.Equal("data", File.ReadAllText(Path.Combine(mFolder, "renamed.txt")))

        ' Pointing the object at the copy and deleting it leaves its path naming no file, which
        ' the last two calls then use.
        f.FullPathAndName = Path.Combine(mFolder, "copy.txt")
        Assert.Equal(1, CInt(f.Delete(True)))
        Assert.False(File.Exists(Path.Combine(mFolder, "copy.txt")))
        ' A missing source renames and copies nothing.
        Assert.Equal(0, CInt(f.Rename("other.txt", True)))
        Assert.Equal(0, CInt(f.CopyFile(Path.Combine(mFolder, "other.txt"), True)))
    End Sub
End Class
