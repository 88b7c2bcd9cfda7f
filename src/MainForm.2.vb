Imports System.Globalization
Imports System.Xml
Imports System.IO
Imports System.Reflection

''' <summary>
''' Main window that reviews each estimate file dropped on it and lists the problems it finds in the
''' results box. Only one file is open at a time.
''' </summary>
Public Class MainForm
    ''' <summary>
    ''' Holds the file under review. It is Nothing between reviews, and Review relies on that to
    ''' open each dropped file fresh.
    ''' </summary>
    Dim xf As XactFile

    ''' <summary>
    ''' Opens a file only when none is open. If CloseXactFile were skipped, the next call would keep
    ''' the previous file and ignore FileName.
    ''' </summary>
    Private Sub OpenXactFile(FileName As String)
        If xf Is Nothing Then
            xf = New XactFile(FileName)
        End If
    End Sub

    Private Sub CloseXactFile()
        If xf IsNot Nothing Then
            xf.Close()
        End If

        ' Cleared even when nothing was open, so the next OpenXactFile always creates a new
        ' reader.
        xf = Nothing
    End Sub

    Private Sub ReviewEstimate(Estimate As XmlElement, ByRef Line As Integer, ByRef NeedResequence As Boolean)
        If Estimate Is Nothing Then Exit Sub

        Dim Items As XmlElement = Estimate("ITEMS")

        If Items IsNot Nothing Then

            ' The DISHRS/DISHA pairing is tracked per call, so both items must sit in the same
            ' ITEMS list. A DISHA in another group does not satisfy it.
            Dim ELSDISHRSLine As Integer = 0
            Dim ELSDISHALine As Boolean = False

            For Each ItemNode In Items.ChildNodes
                Dim SummaryRef As XmlElement = ItemNode("SUMMARY_REF")

                If SummaryRef IsNot Nothing Then

                    Dim Item As XmlElement = xf.RefItemElement(SummaryRef.GetAttribute("sumRef"))
                    Dim Summary As XmlElement = Item("SUM_ACTIVITIES")("SUM_ACTIVITY")

                    Line += 1
                    ' A single out-of-order line is enough to ask for resequencing. The warning
                    ' itself is logged once, by Review.
                    If Line <> SummaryRef.GetAttribute("lineNum") Then
                        NeedResequence = True
                    End If

                    ' The blank test comes first, and OrElse stops before the numeric comparison,
                    ' so an empty age is never converted to a number.
                    If SummaryRef.GetAttribute("age") = "" OrElse SummaryRef.GetAttribute("age") = 0 Then
                        ' Age is required only for items with a life expectancy and for USR MISC
                        ' items.
                        If Item.GetAttribute("lifeExpectancy") <> "" Or (Item.GetAttribute("cat") = "USR" And Item.GetAttribute("sel") = "MISC") Then
                            Log("Warning: Estimate line " & SummaryRef.GetAttribute("lineNum") _
                                    & " age not specified")
                        End If
                    End If

                    ' These branches are exclusive. An item gets the rule of the first category it
                    ' matches.
                    If Item.GetAttribute("cat") = "USR" And Item.GetAttribute("sel") = "MISC" Then
                        If SummaryRef.GetAttribute("depType") = "A" Then
                            Log("Warning: Estimate line " & SummaryRef.GetAttribute("lineNum") _
                                    & " USR MISC can not be depreciated by age.  If depreciation is applicable change depreciation type to percent or amount.")
                        End If

                    ElseIf Item.GetAttribute("sel") = "BIDITM" Then
                        If SummaryRef.GetAttribute("depType") = "A" Then
                            Log("Warning: Estimate line " & SummaryRef.GetAttribute("lineNum") _
                                    & " BIDITEM can not be depreciated by age.  If depreciation is applicable change depreciation type to percent or amount.")
                        End If

                    ElseIf Item.GetAttribute("cat") = "ELS" And Item.GetAttribute("sel") = "DISHA" Then
                        'Ignore life expectancy and depreciate by percent at 100%
                        If SummaryRef.GetAttribute("depType") <> "P" OrElse SummaryRef.GetAttribute("dep") <> "100" Then
                            Log("Warning: Estimate line " & SummaryRef.GetAttribute("lineNum") _
                                        & " ELS DISHA should be depreciated by percent at 100% (Payable as incurred)")
                        End If

                    Else
                        ' Items with a life expectancy must use age depreciation. The one
                        ' exception is percent at 100.
                        If SummaryRef.GetAttribute("depType") <> "A" And Item.GetAttribute("lifeExpectancy") <> "" Then
                            If Not (SummaryRef.GetAttribute("depType") = "P" And SummaryRef.GetAttribute("dep") = "100") Then
                                Log("Error: Estimate line " & SummaryRef.GetAttribute("lineNum") _
                                        & " change depreciation type to age")
                            End If
                        End If
                    End If

                    ' Whatever the category, 100% percent depreciation needs the node right after
                    ' the item to be a note of type "N". The last item in the list has no next
                    ' node and always gets the error.
                    If SummaryRef.GetAttribute("depType") = "P" AndAlso SummaryRef.GetAttribute("dep") = "100" Then
                        Dim noteNode As XmlElement = ItemNode.NextSibling

                        If noteNode Is Nothing OrElse noteNode.GetAttribute("type") <> "N" Then
                            Log("Error: Estimate line " & SummaryRef.GetAttribute("lineNum") _
                                    & " depreciated at 100% requires a text note (e.g. 'Payable as incurred')")
                        End If
                    End If


                    ' The O&P exclusion check runs only when overhead or profit is set above zero.
                    ' A blank parameter counts as not set.
                    If (xf.ParamOverhead <> "" AndAlso xf.ParamOverhead > 0) _
                        Or (xf.ParamProfit <> "" AndAlso xf.ParamProfit > 0) Then
                        If Item.GetAttribute("cat") = "USR" And Item.GetAttribute("sel") = "MISC" Then
                            If SummaryRef.GetAttribute("nonOP") <> "1" Then
                                Log("Warning: Estimate line " & SummaryRef.GetAttribute("lineNum") _
                                            & " USER MISC item should probably be excluded from O&P")
                            End If
                        End If
                    End If

                    If Item.GetAttribute("cat") = "ELS" And Item.GetAttribute("sel") = "DISHRS" Then
                        ELSDISHRSLine = SummaryRef.GetAttribute("lineNum")
                    End If

                    If Item.GetAttribute("cat") = "ELS" And Item.GetAttribute("sel") = "DISHA" Then
                        ELSDISHALine = True
                    End If

                End If
            Next

            ' Reports the line of the last DISHRS seen, and only when no DISHA appeared anywhere
            ' in this list.
            If ELSDISHRSLine > 0 And ELSDISHALine = False Then
                Log("Error: Estimate line " & ELSDISHRSLine & " ELS DISHRS (Dish Detach & Reset) also requires ELS DISHA (Dish Alignment)")
            End If
        End If

        ' Only GROUP children are reviewed recursively. Other child elements are ignored here.
        For Each EstimateNode As XmlElement In Estimate
            If EstimateNode.Name = "GROUP" Then
                ReviewEstimate(EstimateNode, Line, NeedResequence)
            End If

        Next
    End Sub

    Private Sub ClearLog()
        ResultsTextBox.Clear()
    End Sub

    ''' <summary>
    ''' Decodes a backslash plus two hex digits into one character. For example, "\41" becomes "A".
    ''' If the two characters are not hex, like "\zz", all three are kept as-is. A backslash near
    ''' the end with fewer than two characters after it is also appended unchanged.
    ''' </summary>
    Private Function Unescape(s As String) As String
        Dim Result As String = ""
        Dim Temp As String = ""

        For i As Integer = 0 To s.Length - 1
            If Temp = "" Then
                If CStr(s(i)) = "\" Then
                    Temp = CStr(s(i))
                Else
                    Result = Result & CStr(s(i))
                End If

            Else
                Temp = Temp & CStr(s(i))

                If Temp.Length = 3 Then
                    ' Append character

                    Try
                        Dim div As Integer = Int32.Parse(Microsoft.VisualBasic.Right(Temp, 2), NumberStyles.HexNumber)
                        Result = Result & Chr(div)
                    Catch ex As Exception
                        ' Not a hex escaped character.  As-is
                        Result = Result & Temp
                    End Try

                    Temp = ""
                End If
            End If
        Next

        If Temp <> "" Then
            Result = Result & Temp
        End If

        Return Result
    End Function


    ''' <summary>
    ''' Runs every check on one file and logs the results. Any exception stops the remaining checks
    ''' and logs the message instead of "Done". The file is closed on both paths so the next dropped
    ''' file is opened.
    ''' </summary>
    Private Sub Review(FileName As String)
        Try
            OpenXactFile(FileName)
            Log("Reviewing: " & xf.FileNumber)
            If xf.Profile <> "5L" Then
                Log("Warning: Profile should be 'Carrier'")
            End If

            ' Lines are counted by splitting on CR. A trailing CR adds an empty entry, so one
            ' blank line at the end of a four-line header pushes the count to 5 and triggers the
            ' warning.
            Dim CompanyHeaderLines As Integer = Unescape(xf.CompanyHeaderInfo).Split(Chr(13)).Count
            If CompanyHeaderLines > 4 Then
                Log("Warning: Company header Info section is longer than 4 lines.  This sometimes causes the Photo Sheet to print only 1 per page.  Make sure you don't repeat the company name and make sure there are no blank lines at the end of the header.")
            End If

            Dim opDescriptions As XmlElement = xf.OperationDescriptionsElement
            If opDescriptions Is Nothing Then
                Log("Error: Print | Estimate Reports | Line Item Detail, Operation descriptions are all blank")
            Else
                If opDescriptions.GetAttribute("remove") = "" Then
                    Log("Error: Print | Estimate Reports | Line Item Detail, Operation description for Remove(-) is blank")
                End If

                If opDescriptions.GetAttribute("replaceAndRemove") = "" Then
                    Log("Error: Print | Estimate Reports | Line Item Detail, Operation description for R&R(&) is blank")
                End If

                If opDescriptions.GetAttribute("detachAndReset") = "" Then
                    Log("Error: Print | Estimate Reports | Line Item Detail, Operation description for Detach&Reset(R) is blank")
                End If

                If opDescriptions.GetAttribute("repair") = "" Then
                    Log("Error: Print | Estimate Reports | Line Item Detail, Operation description for Repair(F) is blank")
                End If

                If opDescriptions.GetAttribute("materialOnly") = "" Then
                    Log("Error: Print | Estimate Reports | Line Item Detail, Operation description for Material Only(M) is blank")
                End If

                If opDescriptions.GetAttribute("installOnly") = "" Then
                    Log("Error: Print | Estimate Reports | Line Item Detail, Operation description for Install(I) is blank")
                End If
            End If

            If Not xf.ParamDepreciateMaterial Then
                Log("Error: Claim Info | Parameters | Check 'Depreciate Material'")
            End If

            If Not xf.ParamDepreciateNonMaterial Then
                Log("Error: Claim Info | Parameters | Check 'Depreciate Non-Material'")
            End If

            If xf.ParamDepreciateRemoval Then
                Log("Error: Claim Info | Parameters | Uncheck 'Depreciate Removal'")
            End If

            If Not xf.ParamDepreciateOverheadAndProfit Then
                Log("Error: Claim Info | Parameters | Check 'Depreciate Overhead and Profit'")
            End If

            If Not xf.ParamDepreciateTaxes Then
                Log("Error: Claim Info | Parameters | Check 'Depreciate Sales Tax'")
            End If

            If xf.DateInspected = "" Then
                Log("Warning: Claim Info | Insured Info | Date inspected is needed to verify the price list")
            Else
                ' Builds an uppercase three-letter month plus a two-digit year in the current
                ' culture, matched against the last 5 characters of the price list name. A date
                ' that does not parse throws and ends the review.
                Dim PriceListMonth As String = CDate(xf.DateInspected).ToString("MMMyy").ToUpper

                If Microsoft.VisualBasic.Right(xf.PriceList, 5) <> PriceListMonth Then
                    Log("Error: Price list should match the date inspected (" & PriceListMonth & ")")
                End If
            End If

            Dim ParamTaxesElement As XmlElement = xf.ParamTaxesElement

            If ParamTaxesElement IsNot Nothing Then

                For i As Integer = 0 To ParamTaxesElement.ChildNodes.Count - 1
                    If ParamTaxesElement.ChildNodes(i).Attributes("taxOP").Value <> "Neither" Then
                        Log("Error: Claim Info | Parameters | Sales Tax '" & ParamTaxesElement.ChildNodes(i).Attributes("type").Value & "' Tax Type should be set to 'Neither'")
                    End If
                Next
            End If

            ' One coverage with a non-blank, nonzero deductible is enough. The scan stops there.
            Dim deductibleRecorded As Boolean = False
            Dim Coverages As XmlElement = xf.CoveragesElement
            If Coverages IsNot Nothing Then
                For Each CoverageNode As XmlElement In Coverages.ChildNodes
                    If CoverageNode.GetAttribute("deductible") <> "" AndAlso CoverageNode.GetAttribute("deductible") <> 0 Then
                        deductibleRecorded = True
                        Exit For
                    End If
                Next
            End If

            If Not deductibleRecorded Then
                Log("Warning: Deductible not specified")
            End If

            If xf.GLRAdminElement Is Nothing Then
                Log("Error: GLR Admin details are empty")
            Else
                ' The blank test comes before the zero test. That way ElseIf only converts a
                ' non-empty value to a number.
                If xf.GLRReportNumber = "" Then
                    Log("Error: GLR Report Number is blank")
                ElseIf xf.GLRReportNumber = 0 Then
                    Log("Error: GLR Report Number is zero")
                End If

                If Not xf.GLRIsFinal Then
                    Log("Warning: GLR is marked as a Status Report")
                End If
            End If

            If xf.GLRRecommendElement Is Nothing Then
                Log("Error: GLR Recommendation details are empty")
            Else
                If xf.GLRRecommend = "Payment" Then
                    ' A blank total counts as $0 for both recommendation checks.
                    If xf.TotalClaim <> "" AndAlso xf.TotalClaim > 0 Then
                        If xf.GLRPaymentType = "RCV" Then
                            Log("Warning: GLR recommends RCV payment")
                        End If

                        ' Cannot check payment split type (check/EFT)
                    Else
                        Log("Warning: GLR recommends payment but claim is $0")
                    End If
                ElseIf xf.GLRRecommend = "NoPayment" Then
                    If xf.TotalClaim <> "" AndAlso xf.TotalClaim > 0 Then
                        ' Currency is formatted with the current culture.
                        Log("Warning: GLR recommends no payment but claim is " & CDbl(xf.TotalClaim).ToString("c"))
                    End If
                End If
            End If

            Dim BodyElement As XmlElement = xf.GLRBodyElement
            If BodyElement Is Nothing OrElse BodyElement.ChildNodes.Count = 0 Then
                Log("Warning: General Loss Report remarks is empty")
            End If

            If Not xf.SettingRoofAnnotations Then
                Log("Warning: Print | Estimate Reports | Sketch | 'Print Roof Annotations' should be checked")
            End If

            If Not xf.SettingPrintProposed Then
                Log("Warning: Print | Estimate Reports | Sketch | 'Print Proposed' should be checked")
            End If

            Dim SketchDocumentsElement As XmlElement = xf.SketchDocumentsElement

            If SketchDocumentsElement IsNot Nothing Then
                For Each SketchDocument As XmlElement In SketchDocumentsElement
                    For Each SketchDocumentNode As XmlElement In SketchDocument.ChildNodes
                        If SketchDocumentNode.Name = "SKETCHVIEW" Then
                            If SketchDocumentNode.GetAttribute("name") = "Default Print View" Then
                                ' Warns whenever the 4096 bit is set in displayFlags. An empty or
                                ' non-numeric value makes CLng throw, which ends the review.
                                If CLng(SketchDocumentNode.GetAttribute("displayFlags")) And 4096 Then
                                    Log("Warning: Sketch '" & SketchDocument.GetAttribute("name") & "' Print | Estimate Reports | Sketch | Edit Default View | 'Annotations' should be checked")
                                End If
                            End If
                        ElseIf SketchDocumentNode.Name = "SKETCHSTRUCTURE" Then
                            If SketchDocumentNode.GetAttribute("name") = "Proposed" Then
                                For Each SketchDocumentLevelNode As XmlElement In SketchDocumentNode.ChildNodes
                                    If SketchDocumentLevelNode("SKETCHROOF") IsNot Nothing Then
                                        If SketchDocumentLevelNode("SKETCHARROW") Is Nothing Then
                                            Log("Warning: Sketch '" & SketchDocument.GetAttribute("name") & "', Level '" & SketchDocumentLevelNode.GetAttribute("name") & "', Roof with no Arrow indicating storm direction.  If applicable, test square locations and/or damage should be indicated as well.")
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next

                    Dim DocumentPrefs As String = SketchDocument.GetAttribute("documentPrefs")

                    ' Either setting triggers the warning: openings are ignored, or the deduct
                    ' value is anything other than "0".
                    If xf.ExtractProperty(DocumentPrefs, "DoorIgnoreOpening") = "1" _
                            OrElse xf.ExtractProperty(DocumentPrefs, "DoorDeductOpening") <> "0" Then
                        Log("Warning: Sketch '" & SketchDocument.GetAttribute("name") & "' Options | Preferences | Door and Windows Defaults, Deduct Doors > 0 sf")
                    End If

                    If xf.ExtractProperty(DocumentPrefs, "WindowIgnoreOpening") = "1" _
                            OrElse xf.ExtractProperty(DocumentPrefs, "WindowDeductOpening") <> "0" Then
                        Log("Warning: Sketch '" & SketchDocument.GetAttribute("name") & "' Options | Preferences | Door and Windows Defaults, Deduct Windows > 0 sf")
                    End If
                Next
            End If

            Dim LineNum As Integer = 0
            Dim NeedResequence As Boolean = False

            ReviewEstimate(xf.EstimateElement, LineNum, NeedResequence)
            If NeedResequence Then
                Log("Warning: Estimate needs to be resequenced")
            End If

            Dim MinimumAppliedAtEstimateLevel As Boolean = False

            If xf.MinimumsElement IsNot Nothing Then

                For Each MinimumElement As XmlElement In xf.MinimumsElement.ChildNodes
                    ' A minimum counts as applied unless doNotApply is exactly "1".
                    If MinimumElement.GetAttribute("doNotApply") <> "1" Then
                        MinimumAppliedAtEstimateLevel = True
                        Exit For
                    End If
                Next
            End If

            If MinimumAppliedAtEstimateLevel Then
                Log("Error: Estimate Items | Labor Minimums, one or more labor minimums is applied at the estimate level.  Uncheck and add the item(s) within the estimate if a minimum is applicable.")
            End If

            Dim ImageNumber As Integer = 0
            Dim NeedResequenceImages As Boolean = False

            If xf.ImagesElement IsNot Nothing Then
                For Each ImageNode As XmlElement In xf.ImagesElement
                    ' Photos are expected to be numbered 1, 2, 3 in document order. Any mismatch
                    ' produces one warning after the loop.
                    ImageNumber += 1

                    If ImageNode.GetAttribute("imgOrder") <> ImageNumber Then
                        NeedResequenceImages = True
                    End If

                    If ImageNode("DESC") Is Nothing Then
                        Log("Warning: Photo " & ImageNode.GetAttribute("imgOrder") & " has no description")
                    End If
                Next
            End If

            If NeedResequenceImages Then
                Log("Warning: Photos need to be resequenced")
            End If

            ' The comparison is strictly greater, so a total of exactly 50000 gives no reminder.
            If xf.TotalLoss <> "" AndAlso xf.TotalLoss > 50000 Then
                Log("REMINDER: Valuation and Reserve required over $50,000")
            End If

            Log("Done")
            CloseXactFile()

        Catch ex As Exception
            Log("Program Error - Review NOT Complete: " & ex.Message)
            CloseXactFile()

        End Try
    End Sub

    Private Sub Log(s As String)
        ' CR LF is appended so each entry starts a new line in the multiline box.
        ResultsTextBox.AppendText(s & Chr(13) & Chr(10))
    End Sub

    Private Sub Print()
        ' GetTempFileName creates an empty .tmp file. It is removed and its unique name reused
        ' with a .txt extension, so the shell "print" verb uses the text file handler.
        Dim filePath = Path.GetTempFileName
        File.Delete(filePath)

        filePath = Path.Combine(Path.GetDirectoryName(filePath), Path.GetFileNameWithoutExtension(filePath) & ".txt")

        Dim outFile As New StreamWriter(filePath)

        Try
            outFile.Write(ResultsTextBox.Text)
        Finally
            outFile.Close()
        End Try

        Dim Info As New Diagnostics.ProcessStartInfo
        Info.FileName = filePath
        Info.Verb = "print"
        Info.UseShellExecute = True

        Diagnostics.Process.Start(Info)
    End Sub

    Private Sub MainForm_DragDrop(sender As Object, e As DragEventArgs) Handles Me.DragDrop
        ' The log is cleared once per drop, so results for every file in a multi-file drop stay
        ' together.
        ClearLog()

        ' DragEnter accepts only file drops, so this data is a list of paths.
        Dim files() As String = e.Data.GetData("FileDrop", True)

        For i As Integer = 0 To files.Length - 1
            Review(files(i))
        Next
    End Sub

    Private Sub MainForm_DragEnter(sender As Object, e As DragEventArgs) Handles Me.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop, True) Then
            e.Effect = DragDropEffects.All
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim fv As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
        VersionLabel.Text = Application.ProductVersion & ", " & fv.LegalCopyright & ", " & fv.CompanyName

        ' Registered at load so that assemblies the runtime cannot find are resolved before any
        ' file is reviewed.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, New ResolveEventHandler(AddressOf MyResolveEventHandler)
    End Sub

    ''' <summary>
    ''' Resolves a failed load only for assemblies this program references. It matches on the simple
    ''' name, the text before the first comma, and loads that name plus ".dll" from a fixed folder.
    ''' Any other name returns Nothing, and the load fails as usual.
    ''' </summary>
    Public Function MyResolveEventHandler(sender As Object, args As ResolveEventArgs) As System.Reflection.Assembly
        'This handler is called only when the common language runtime tries to bind to the assembly and fails.

        Dim exeAssembly As Assembly
        exeAssembly = Reflection.Assembly.GetExecutingAssembly

        ' Get the names of the referenced assemblies.
        Dim referenceAssemblies() As AssemblyName = exeAssembly.GetReferencedAssemblies()

        For Each referenceAssembly As AssemblyName In referenceAssemblies
            ' Check for the assembly names that have raised the "AssemblyResolve" event.
            If referenceAssembly.FullName.Substring(0, referenceAssembly.FullName.IndexOf(",")) = _
                    args.Name.Substring(0, args.Name.IndexOf(",")) Then
                'Build the path of the assembly from where it has to be loaded.
                Dim filePath As String = "C:\Program Files (x86)\Xactware\Xactimate28\CORE\" & args.Name.Substring(0, args.Name.IndexOf(",")) & ".dll"

                Dim MyAssembly As Assembly
                MyAssembly = Assembly.LoadFrom(filePath)
                Return MyAssembly
            End If
        Next
        Return Nothing
    End Function

End Class
