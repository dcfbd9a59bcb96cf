' Checks the size text used in the list's size column and the type filter built from the six check
' boxes.
Imports FileUndelete

Public Class SizeAndTypeFilterTests
    <Fact>
    Public Sub GetDriveSizeTakesTheLargestUnitReached()
        Assert.Equal("0 Bytes", DrivesLoader.GetDriveSize(0))
        Assert.Equal("1023 Bytes", DrivesLoader.GetDriveSize(1023))
        ' Each value is divided by the largest power of 1024 it reaches: 1536 / 1024 = 1.5 KB,
        ' 33030144 / 1048576 = 31.5 MB, while 1023 stays in bytes.
        Assert.Equal("1.5 KB", DrivesLoader.GetDriveSize(1536))
        Assert.Equal("31.5 MB", DrivesLoader.GetDriveSize(33030144))
        Assert.Equal("3 GB", DrivesLoader.GetDriveSize(3221225472L))
    End Sub

    <Fact>
    Public Sub ScanPredicateKeepsTheCheckedCategories()
        Dim all = UndeleteFileTypeScan.ScanPredicate.Create(True, True, True, True, True, True)
        Assert.True(all.ShouldInclude(".exe"))
        Dim none = UndeleteFileTypeScan.ScanPredicate.Create(False, False, False, False, False, False)
        Assert.False(none.ShouldInclude(".jpg"))
        Dim pictures = UndeleteFileTypeScan.ScanPredicate.Create(True, False, False, False, False, False)
        ' An extension without the dot and in capitals still counts as a picture.
        Assert.True(pictures.ShouldInclude("JPG"))
        Assert.False(pictures.ShouldInclude(".doc"))
        Assert.False(pictures.ShouldInclude(""))
        ' Other is an uncatalogued or missing extension, not a catalogued one of an unchecked category.
        Dim other = UndeleteFileTypeScan.ScanPredicate.Create(False, False, False, False, False, True)
        Assert.True(other.ShouldInclude(".bin"))
        Assert.True(other.ShouldInclude(""))
        Assert.False(other.ShouldInclude(".mp3"))
    End Sub
End Class
