Imports System.IO
Imports Xunit

''' <summary>
''' One test a job, each through MainForm as the program shows it.
''' </summary>
Public Class JobTests

  <Fact>
  Public Sub LoadFillsTheVersionLine()
    Using f As New DropForm
      f.Show()
      Assert.Matches("^[^,]+, Copyright © RACE, RACE$", f.Controls("VersionLabel").Text)
    End Using
  End Sub

  <Fact>
  Public Sub DroppedPackageIsReviewed()
    Dim d = Document()
    ' Removing every IMAGE gives both photo warnings, since the kept document names its claim
    ' process letter in a photo's description.
    Remove(d, "/XACTDOC/IMAGES")
    Using f As New DropForm
      Assert.Equal("Reviewing: F-100" + vbCrLf + "Warning: No photos" + vbCrLf +
                   "Warning: No photo of claim process letter" + vbCrLf + "Done" + vbCrLf, f.Drop(Package(d)))
    End Using
  End Sub

  <Fact>
  Public Sub SealedPackageIsReviewedThroughESXCLib()
    Using f As New DropForm
      ' With True, the XACTDOC.XML zip is packed as entry XACTDOC.ZIPXML inside an outer zip; the
      ' unchanged document must still give only the header line and Done.
      Assert.Equal("Reviewing: F-100" + vbCrLf + "Done" + vbCrLf, f.Drop(Package(Document(), True)))
    End Using
  End Sub

  <Fact>
  Public Sub SeveralFilesAreReviewedInOrderAndTheNextDropClearsTheBox()
    Dim a = Document(), b = Document()
    SetAttribute(a, "/XACTDOC/ADM", "fileNumber", "A-1")
    SetAttribute(b, "/XACTDOC/ADM", "fileNumber", "B-2")
    Dim pb As String = Package(b)
    Using f As New DropForm
      Assert.Equal("Reviewing: A-1" + vbCrLf + "Done" + vbCrLf + "Reviewing: B-2" + vbCrLf + "Done" + vbCrLf, f.Drop(Package(a), pb))
      ' pb is built once and dropped twice, so this shows a new drop replaces the box's text
      ' instead of adding to the four earlier lines.
      Assert.Equal("Reviewing: B-2" + vbCrLf + "Done" + vbCrLf, f.Drop(pb))
    End Using
  End Sub

  <Fact>
  Public Sub BrokenFilesEndTheirReviewAndTheNextIsReviewed()
    Dim NotZip As String = Path.GetTempFileName()
    File.WriteAllText(NotZip, "not a package")
    Dim Lacking = Document()
    Remove(Lacking, "/XACTDOC/PARAMS")
    Using f As New DropForm
      ' NotZip fails before any Reviewing line; Lacking fails after its header line; the last
      ' package still reviews, and the final vbCrLf leaves an empty last element.
      Dim Lines = f.Drop(NotZip, Package(Lacking), Package(Document())).Split({vbCrLf}, StringSplitOptions.None)
      Assert.StartsWith("Program Error - Review NOT Complete: ", Lines(0))
      Assert.Equal("Reviewing: F-100", Lines(1))
      Assert.StartsWith("Program Error - Review NOT Complete: ", Lines(2))
      Assert.Equal({"Reviewing: F-100", "Done", ""}, Lines.Skip(3))
    End Using
  End Sub

  <Fact>
  Public Sub DragOfFilesIsAcceptedAndDragOfTextRefused()
    Using f As New DropForm
      ' A FileDrop payload is accepted, but plain text is refused even when it names a zip.
      Assert.Equal(DragDropEffects.All, f.DragEnterWith(New DataObject(DataFormats.FileDrop, {"estimate.zip"})))
      Assert.Equal(DragDropEffects.None, f.DragEnterWith(New DataObject(DataFormats.Text, "estimate.zip")))
    End Using
  End Sub
End Class
