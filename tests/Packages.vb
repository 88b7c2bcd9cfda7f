Imports System.IO
Imports System.IO.Compression
Imports System.Xml
Imports Xunit

' Each test opens forms of its own; WinForms under Mono wants them opened one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A MainForm that takes drops as the desktop hands them on: OnDragEnter and OnDragDrop raise the
''' form's own DragEnter and DragDrop events.
''' </summary>
Public Class DropForm
  Inherits MainForm

  Public Function Drop(ParamArray Files() As String) As String
    OnDragDrop(New DragEventArgs(New DataObject(DataFormats.FileDrop, Files), 0, 0, 0, DragDropEffects.All, DragDropEffects.All))
    Return Controls("ResultsTextBox").Text
  End Function

  Public Function DragEnterWith(Data As DataObject) As DragDropEffects
    Dim e As New DragEventArgs(Data, 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
    OnDragEnter(e)
    Return e.Effect
  End Function
End Class

''' <summary>
''' Builds estimate packages at run time from the XACTDOC.XML kept beside the tests.
''' </summary>
Module Packages
  ' The kept document passes every rule once its price list ends with the month inspected, which
  ' is spelt in the current culture, as Review spells it.
  Function Document() As XmlDocument
    Dim d As New XmlDocument
    d.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "XACTDOC.XML"))
    Dim p As XmlElement = d.SelectSingleNode("/XACTDOC/PARAMS")
    p.SetAttribute("priceList", p.GetAttribute("priceList") + CDate("2025-06-15").ToString("MMMyy").ToUpper())
    Return d
  End Function

  Sub SetAttribute(d As XmlDocument, XPath As String, Name As String, Value As String)
    CType(d.SelectSingleNode(XPath), XmlElement).SetAttribute(Name, Value)
  End Sub

  Sub Remove(d As XmlDocument, XPath As String)
    For Each n As XmlNode In d.SelectNodes(XPath)
      n.ParentNode.RemoveChild(n)
    Next
  End Sub

  ' An estimate line for the price list item Id; Attributes, written with single quotes, go on its
  ' SUMMARY_REF.
  Function Line(Id As String, LineNum As Integer, Optional Attributes As String = "") As String
    Return "<ITEM><SUMMARY_REF sumRef='" & Id & "' lineNum='" & LineNum & "' " & Attributes & " /></ITEM>"
  End Function

  Function Items(ParamArray Lines() As String) As String
    Return "<ITEMS>" + String.Join("", Lines) + "</ITEMS>"
  End Function

  Function Group(Desc As String, ParamArray Children() As String) As String
    Return "<GROUP desc='" + Desc + "'>" + String.Join("", Children) + "</GROUP>"
  End Function

  ' Replaces all that the estimate's top group holds.
  Function Estimate(ParamArray Children() As String) As Action(Of XmlDocument)
    Return Sub(d) d.SelectSingleNode("/XACTDOC/GROUP").InnerXml = String.Join("", Children)
  End Function

  Function Zip(EntryName As String, Data As Byte()) As Byte()
    Dim m As New MemoryStream
    Using z As New ZipArchive(m, ZipArchiveMode.Create, True)
      Using s = z.CreateEntry(EntryName).Open()
        s.Write(Data, 0, Data.Length)
      End Using
    End Using
    Return m.ToArray()
  End Function

  ''' <summary>
  ''' Writes a package holding d as XACTDOC.XML, or, Sealed, as XACTDOC.ZIPXML in the form the
  ''' ESXCLib stand-in opens, and returns its path.
  ''' </summary>
  Function Package(d As XmlDocument, Optional Sealed As Boolean = False) As String
    Dim Xml As Byte() = Text.Encoding.UTF8.GetBytes(d.OuterXml)
    Dim FileName As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() + ".zip")
    File.WriteAllBytes(FileName, If(Sealed, Zip("XACTDOC.ZIPXML", Zip("XACTDOC.XML", Xml)), Zip("XACTDOC.XML", Xml)))
    Return FileName
  End Function

  ''' <summary>
  ''' Drops the kept document, changed by Edit, and returns the lines logged between
  ''' "Reviewing" and "Done".
  ''' </summary>
  Function Findings(Edit As Action(Of XmlDocument)) As String()
    Dim d As XmlDocument = Document()
    Edit(d)
    Dim FileName As String = Package(d)
    Using f As New DropForm
      Dim Lines As String() = f.Drop(FileName).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
      File.Delete(FileName)
      Assert.Equal("Reviewing: F-100", Lines(0))
      Assert.Equal("Done", Lines(Lines.Length - 1))
      Return Lines.Skip(1).Take(Lines.Length - 2).ToArray()
    End Using
  End Function
End Module
