' Reviews estimate files dropped onto the form and appends each finding as a line to
' ResultsTextBox. Each dropped path is opened into the shared xf object, then the header,
' parameter, coverage, report, sketch, estimate-item, minimum and photo settings are checked in
' turn. ReviewEstimate walks the estimate and its nested GROUP elements recursively, passing a
' running line counter and two flags back to Review through ByRef arguments. Review opens the file
' before any check and closes it both after success and after any exception, so xf is Nothing
' between files. Results can be printed through a temporary text file, and a resolve handler
' registered on load supplies missing referenced assemblies from a fixed folder.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Xml

Public Class MainForm

  ''' <summary>
  ''' The single file object that every check reads through; OpenXactFile sets it and CloseXactFile
  ''' clears it.
  ''' </summary>
  Private xf As Pritetia.XactFile
  ''' <summary>
  ''' Set to True in Review when the profile code is "AZ" or the company header name equals the
  ''' expected company name.
  ''' </summary>
  Private bIsAutoOwners As Boolean = False

  ''' <summary>
  ''' A new file is created only when no file is held; if xf is already set, FileName is ignored, so
  ''' Review closes the file on every exit path before the next file is opened.
  ''' </summary>
  Private Sub OpenXactFile(FileName As String)
    If xf Is Nothing Then
      xf = New XactFile(FileName)
    End If
  End Sub

  ''' <summary>
  ''' Always clears xf, even when Close was not needed, so the next OpenXactFile builds a fresh
  ''' object.
  ''' </summary>
  Private Sub CloseXactFile()
    ' if needed write xactimate file here
    If xf IsNot Nothing Then xf.Close()
    xf = Nothing

  End Sub

  Private Sub ReviewEstimate(Estimate As XmlElement, ByRef Line As Integer, ByRef NeedResequence As Boolean, ByRef HasDumpster As Boolean)

    ' A missing element returns with the counters untouched, so Review's LineNumber stays 0.
    If Estimate Is Nothing Then Exit Sub

    Dim Items = Estimate.Item("ITEMS")
    If Items IsNot Nothing Then

      ' These are local to one ITEMS list, so DISHRS and DISHA are paired only within the same
      ' group, not across groups.
      Dim DishResetLine As Integer = 0
      Dim HasDishAlignment As Boolean = False
      For Each i In Items.ChildNodes
        Dim se As XmlElement = i("SUMMARY_REF")
        Dim ItemEl As XmlElement
        Dim ActivityEl As XmlElement
        If se IsNot Nothing Then
          ' The summary row carries the per-line values (lineNum, age, depType, dep, nonOP), while
          ' the referenced item carries the catalog values (cat, sel, desc, coverage,
          ' lifeExpectancy).
          ItemEl = xf.RefItemElement(se.GetAttribute("sumRef"))
          ActivityEl = ItemEl.Item("SUM_ACTIVITIES")("SUM_ACTIVITY")

          ' The counter is incremented before the comparison, so the first item anywhere in the
          ' tree must carry lineNum 1. A mismatch only sets the flag; it is not logged per line.
          Line += 1
          If Line <> CDbl(se.GetAttribute("lineNum")) Then NeedResequence = True

          ' Category and selector are joined with no separator, e.g. "DMO" and "TREEHR" give
          ' "DMOTREEHR", the form looked up in the XactCodes tables.
          Dim CodeKey As String = ItemEl.GetAttribute("cat") + ItemEl.GetAttribute("sel")
          If InStr(ItemEl.GetAttribute("desc"), "Minimum") <> 0 Then
            Log("Error: Estimate line " + se.GetAttribute("lineNum") + " " + CodeKey + ", Minimum charges should not be used.  Replace with a corresponding number of labor hours and add any necessary material or equipment.")
          End If

          If XactCodes.RoofingWithFelt.Keys.Contains(CodeKey) Then
            Log("Error: Estimate line " + se.GetAttribute("lineNum") + " " + CodeKey + " use the version that does not include felt, then add felt separately.")
          End If

          If CodeKey = "DMOTREEHR" Then
            ' The coverage is looked up by "COV" plus the item's coverage attribute. The
            ' coverage-name test and the group-description test are independent, so both errors
            ' can be logged for one line.
            Dim cov As XmlElement = xf.CoverageElement("COV" + ItemEl.GetAttribute("coverage"))
            If InStr(cov.GetAttribute("covName"), "Tree Debris") = 0 Then Log("Error: Estimate line " + se.GetAttribute("lineNum") + " " + CodeKey + " contains disposal costs. If this is to remove from a structure use DMOTREELHR instead.  Otherwise, this should be tied to ""Tree Debris"" coverage.")
            If InStr(Estimate.GetAttribute("desc"), "Tree Debris", CompareMethod.Text) = 0 Then Log("Error: Estimate line " + se.GetAttribute("lineNum") + " " + CodeKey + " should be placed in a group called ""Tree Debris""")

          ElseIf XactCodes.TreeNeedGroup.Keys.Contains(CodeKey) Then
            ' Warns only when the group description contains neither "Tree Debris" nor "Tree Off",
            ' compared without regard to case.
            If InStr(Estimate.GetAttribute("desc"), "Tree Debris", CompareMethod.Text) = 0 And InStr(Estimate.GetAttribute("desc"), "Tree Off", CompareMethod.Text) = 0 Then
              Log("Warning: Estimate line " + se.GetAttribute("lineNum") + " Unless you are replacing the tree this item should be placed in a group called ""Tree Debris"" or ""Tree Off Structure"" as appropriate.")
            End If
          End If

          If XactCodes.GutterNeedGroup.Keys.Contains(CodeKey) Then
            If InStr(Estimate.GetAttribute("desc"), "Gutter", CompareMethod.Text) = 0 Then
              Log("Error: Estimate line " + se.GetAttribute("lineNum") + " Should be placed in a group called ""Gutters and Downspouts""")
            End If
          End If

          ' A dumpster code anywhere in the tree sets HasDumpster, even when it sits in the wrong
          ' group; Review warns only when no such code is found at all.
          If XactCodes.DumpsterNeedGroup.Keys.Contains(CodeKey) Then
            HasDumpster = True
            If InStr(Estimate.GetAttribute("desc"), "Dumpster", CompareMethod.Text) = 0 Then
              Log("Error: Estimate line " + se.GetAttribute("lineNum") + " Should be placed in a group called ""Dumpster""")
            End If
          End If

          ' Depreciation Section
          If se.GetAttribute("age") = "" OrElse CDbl(se.GetAttribute("age")) = 0 Then
            ' An empty or zero age counts as unspecified, and OrElse keeps CDbl from seeing empty
            ' text. The warning applies only to items with a life expectancy and to USR MISC.
            If ItemEl.GetAttribute("lifeExpectancy") <> "" Or (ItemEl.GetAttribute("cat") = "USR" And ItemEl.GetAttribute("sel") = "MISC") Then
              Log("Warning: Estimate line " + se.GetAttribute("lineNum") + " age not specified")
            End If
          End If

          ' Only the first matching branch applies. Any item with sel BIDITM takes the second
          ' branch whatever its category. ELS DISHA needs depType "P" and dep exactly "100" as
          ' text, so a dep of "100.0" would still warn.
          If ItemEl.GetAttribute("cat") = "USR" And ItemEl.GetAttribute("sel") = "MISC" Then
            If se.GetAttribute("depType") = "A" Then
              Log("Warning: Estimate line " + se.GetAttribute("lineNum") + " USR MISC can not be depreciated by age.  If depreciation is applicable change depreciation type to percent or amount.")
            End If
          ElseIf ItemEl.GetAttribute("sel") = "BIDITM" Then
            If se.GetAttribute("depType") = "A" Then
              Log("Warning: Estimate line " + se.GetAttribute("lineNum") + " BIDITEM can not be depreciated by age.  If depreciation is applicable change depreciation type to percent or amount.")
            End If
          ElseIf ItemEl.GetAttribute("cat") = "ELS" And ItemEl.GetAttribute("sel") = "DISHA" Then
            If se.GetAttribute("depType") <> "P" OrElse se.GetAttribute("dep") <> "100" Then
              Log("Warning: Estimate line " + se.GetAttribute("lineNum") + " ELS DISHA should be depreciated by percent at 100% (Payable as incurred)")
            End If
          Else
            ' The general rule: an item with a life expectancy that is not depreciated by age is
            ' an error, unless it is percent at 100. For example, depType "P" with dep "50" is
            ' flagged, while "P" with "100" is not.
            If se.GetAttribute("depType") <> "A" And ItemEl.GetAttribute("lifeExpectancy") <> "" Then
              If se.GetAttribute("depType") <> "P" Or se.GetAttribute("dep") <> "100" Then
                Log("Error: Estimate line " + se.GetAttribute("lineNum") + " change depreciation type to age")
              End If
            End If
          End If

          Dim sf As XmlElement
          ' Percent depreciation at 100 requires the item's next sibling node to be a note row,
          ' marked by type "N".
          If se.GetAttribute("depType") = "P" AndAlso se.GetAttribute("dep") = "100" Then
            sf = i.NextSibling
            If sf Is Nothing OrElse sf.GetAttribute("type") <> "N" Then
              Log("Error: Estimate line " + se.GetAttribute("lineNum") + " depreciated at 100% requires a text note (e.g. 'Payable as incurred')")
            End If
          End If

          ' O&P checks run only when overhead or profit is a positive number; AndAlso keeps blank
          ' values away from CDbl.
          If (xf.ParamOverhead <> "" AndAlso CDbl(xf.ParamOverhead) > 0) Or (xf.ParamProfit <> "" AndAlso CDbl(xf.ParamProfit) > 0) Then
            ' O&P section
            If ItemEl.GetAttribute("cat") = "USR" And ItemEl.GetAttribute("sel") = "MISC" Then
              If se.GetAttribute("nonOP") <> "1" Then
                Log("Warning: Estimate line " + se.GetAttribute("lineNum") + " USER MISC item should probably be excluded from O&P")
              End If
            End If
          End If

          ' Automatic Roof Waste
          If ItemEl.GetAttribute("cat") = "ELS" And ItemEl.GetAttribute("sel") = "DISHRS" Then
            ' Only the last DISHRS line in this list is kept; it is used by the message after the
            ' loop.
            DishResetLine = CInt(se.GetAttribute("lineNum"))
          End If

          If ItemEl.GetAttribute("cat") = "ELS" And ItemEl.GetAttribute("sel") = "DISHA" Then
            HasDishAlignment = True
          End If


          ' Verify auto waste exists
          sf = i.NextSibling
          ' The note that follows each item is searched for the text that appears when roof waste
          ' could not be calculated automatically.
          If sf IsNot Nothing AndAlso sf.GetAttribute("type") = "N" Then
            If sf("ITEM_NOTE")("NOTE").InnerText.IndexOf("The roof waste % is not available") <> -1 Then
              Log("Error: Estimate line " + se.GetAttribute("lineNum") + " Auto Waste is not calculated.  You can only use variables such as SQ or F1SQ + F2SQ")
            End If
          End If

        End If
      Next

      ' Logged once per ITEMS list, naming the last DISHRS line, when no DISHA appeared anywhere
      ' in the same list.
      If DishResetLine > 0 And Not HasDishAlignment Then
        Log("Error: Estimate line " & DishResetLine & " ELS DISHRS (Dish Detach & Reset) also requires ELS DISHA (Dish Alignment)")
      End If
    End If

    ' Scans direct children only; recursion handles deeper levels. For groups "Roof", "Dumpster",
    ' "Interior" in that order, the Dumpster group is reported because another GROUP follows it,
    ' and only then are its own items reviewed.
    For Each e As XmlElement In Estimate
      If e.Name = "GROUP" Then
        If InStr(e.GetAttribute("desc"), "Dumpster", CompareMethod.Text) > 0 Then
          Dim ng As XmlElement = e.NextSibling
          While ng IsNot Nothing
            If ng.Name = "GROUP" Then Exit While
            ng = ng.NextSibling
          End While
          If ng IsNot Nothing Then
            Log("Error: Group """ + e.GetAttribute("desc") + """ should be the last group in it's related coverage (Dwelling, Other Structures, etc.)")
          End If
        End If
        ReviewEstimate(e, Line, NeedResequence, HasDumpster)
      End If
    Next

  End Sub

  Private Sub ClearLog()
    ResultsTextBox.Clear()
  End Sub

  ''' <summary>
  ''' Turns each backslash plus two hex digits into the character with that code and copies all
  ''' other text. For example, "A\0dB" becomes "A", Chr(13), "B". If the two characters after the
  ''' backslash are not hex, all three are kept as they are.
  ''' </summary>
  Private Function Unescape(s As String) As String
    Dim ret As String = ""
    Dim tmp As String = ""
    For i = 0 To s.Length - 1
      If tmp = "" Then
        If s.Chars(i) = "\" Then
          tmp = s.Chars(i)
        Else
          ret += s.Chars(i)
        End If
      Else
        tmp += s.Chars(i)
        ' The buffer now holds the backslash and two characters, and Right takes the two hex
        ' digits.
        If tmp.Length = 3 Then
          Try
            Dim h As Integer = Int32.Parse(Strings.Right(tmp, 2), Globalization.NumberStyles.HexNumber)
            ret += Chr(h)
          Catch ex As Exception
            ret += tmp
          End Try
          tmp = ""
        End If
      End If
    Next
    ' A sequence cut short at the end of the string, such as "ab\4", is appended unchanged.
    If tmp <> "" Then ret += tmp
    Return ret
  End Function


  Private Sub Review(FileName As String)
    ' This sub determines if there is a review form and either
    '   displays an error message if it's not found
    '   verifies each of the sections for which there is a form

    Try
      ' Every check runs inside one Try, so the first exception, for example CDbl on non-numeric
      ' text, skips the remaining checks; the catch still logs the message and closes the file.
      OpenXactFile(FileName)

      Log("Reviewing: " + xf.FileNumber)

      ' Header Info
      If xf.Profile = "AZ" Then
        bIsAutoOwners = True
        If xf.CompanyHeaderName <> "Auto-Owners Insurance Company" Then Log("Error: Company header is not correct")
      ElseIf xf.CompanyHeaderName = "Auto-Owners Insurance Company" Then
        bIsAutoOwners = True
        Log("Error: Use ""Auto Owners Insurance"" profile for company """ + xf.CompanyHeaderName + """")
      ElseIf xf.Profile <> "5L" Then
        Log("Warning: Profile should be 'Carrier'")
      End If

      ' The text is unescaped first so escaped line breaks become Chr(13). Five lines separated by
      ' four breaks split into five parts and trigger the warning.
      If Unescape(xf.CompanyHeaderInfo).Split(Chr(13)).Length > 4 Then
        Log("Warning: Company header Info section is longer than 4 lines.  This sometimes causes the Photo Sheet to print only 1 per page.  Make sure you don't repeat the company name and make sure there are no blank lines at the end of the header.")
      End If

      ' Xactimate O&P information'
      Dim od As XmlElement = xf.OperationDescriptionsElement
      If od Is Nothing Then
        Log("Error: Print | Estimate Reports | Line Item Detail, Operation descriptions are all blank")
      Else
        If od.GetAttribute("remove") = "" Then Log("Error: Print | Estimate Reports | Line Item Detail, Operation description for Remove(-) is blank")
        If od.GetAttribute("replaceAndRemove") = "" Then Log("Error: Print | Estimate Reports | Line Item Detail, Operation description for R&R(&) is blank")
        If od.GetAttribute("detachAndReset") = "" Then Log("Error: Print | Estimate Reports | Line Item Detail, Operation description for Detach&Reset(R) is blank")
        If od.GetAttribute("repair") = "" Then Log("Error: Print | Estimate Reports | Line Item Detail, Operation description for Repair(F) is blank")
        If od.GetAttribute("materialOnly") = "" Then Log("Error: Print | Estimate Reports | Line Item Detail, Operation description for Material Only(M) is blank")
        If od.GetAttribute("installOnly") = "" Then Log("Error: Print | Estimate Reports | Line Item Detail, Operation description for Install(I) is blank")
      End If


      ' Only the last character is tested, so a value such as "7.5%" passes and anything not
      ' ending in "%" warns.
      If Strings.Right(xf.TaxJurisdiction, 1) <> "%" Then
        Log("Warning: Claim Info | Parameters | Pricing | Tax Jurisdiction may be incorrect.  'Total Tax' should only be used in special circumstances.  Verify if using something other than simple percent.")
      End If

      If xf.ParamDepreciateMaterial = False Then
        Log("Error: Claim Info | Parameters | Check 'Depreciate Material'")
      End If

      If xf.ParamDepreciateNonMaterial = False Then
        Log("Error: Claim Info | Parameters | Check 'Depreciate Non-Material'")
      End If

      If xf.ParamDepreciateRemoval = True Then
        Log("Error: Claim Info | Parameters | Uncheck 'Depreciate Removal'")
      End If

      If xf.ParamDepreciateOverheadAndProfit = False Then
        Log("Error: Claim Info | Parameters | Check 'Depreciate Overhead and Profit'")
      End If

      If xf.ParamDepreciateTaxes = False Then
        Log("Error: Claim Info | Parameters | Check 'Depreciate Sales Tax'")
      End If

      If xf.DateInspected = "" Then
        Log("Warning: Claim Info | Insured Info | Date inspected is needed to verify the price list")
      Else
        ' The inspection date becomes an upper-cased three-letter month plus a two-digit year. The
        ' month abbreviation follows the current culture. The price list name must end with those
        ' five characters.
        Dim dp As String = CDate(xf.DateInspected).ToString("MMMyy").ToUpper()
        If Strings.Right(xf.PriceList, 5) <> dp Then
          Log("Error: Price list should match the date inspected (" + dp + ")")
        End If
      End If

      Dim te As XmlElement = xf.ParamTaxesElement
      If te IsNot Nothing Then
        ' Each tax entry that has a taxOP attribute must be "Neither", compared without regard to
        ' case; entries without the attribute are skipped.
        For i = 0 To te.ChildNodes.Count - 1
          If Not te.ChildNodes(i).Attributes("taxOP") Is Nothing Then
            If String.Compare(te.ChildNodes(i).Attributes("taxOP").Value, "Neither", True) <> 0 Then
              Log("Error: Claim Info | Parameters | Sales Tax '" + te.ChildNodes(i).Attributes("type").Value +
                  "' Tax Type should be set to 'Neither'")
            End If
          End If
        Next
      End If


      ' name, address, claim numbers grabbed from Xact rather than verified

      ' Deductible
      Dim HasDeductible As Boolean = False
      ' One coverage with a non-zero deductible is enough; blank deductibles are skipped before
      ' CDbl.
      Dim CovEls As XmlElement = xf.CoveragesElement
      If Not CovEls Is Nothing Then
        For Each e As XmlElement In CovEls.ChildNodes
          If e.GetAttribute("deductible") <> "" AndAlso CDbl(e.GetAttribute("deductible")) <> 0 Then
            HasDeductible = True
            Exit For
          End If
        Next
      End If
      If Not HasDeductible Then
        Log("Warning: Deductible not specified")
      End If

      ' GLR Admin
      If xf.GLRAdminElement Is Nothing Then
        Log("Error: GLR Admin details are empty")
      Else
        ' Blank is tested first so CDbl only ever sees non-empty text.
        If xf.GLRReportNumber = "" Then
          Log("Error: GLR Report Number is blank")
        ElseIf CDbl(xf.GLRReportNumber) = 0 Then
          Log("Error: GLR Report Number is zero")
        End If

        If xf.GLRIsFinal = False Then
          Log("Warning: GLR is marked as a Status Report")
        End If
      End If

      If xf.GLRRecommendElement Is Nothing Then
        Log("Error: GLR Recommendation details are empty")
      Else
        ' With "Payment", a positive total and payment type RCV warn, while a blank or zero total
        ' warns differently. With "NoPayment", a positive total warns and shows the amount as
        ' currency.
        If xf.GLRRecommend = "Payment" Then
          If xf.TotalClaim <> "" AndAlso CDbl(xf.TotalClaim) > 0 Then
            If xf.GLRPaymentType = "RCV" Then
              Log("Warning: GLR recommends RCV payment")
            End If
          Else
            Log("Warning: GLR recommends payment but claim is $0")
          End If
        ElseIf xf.GLRRecommend = "NoPayment" Then
          If xf.TotalClaim <> "" AndAlso CDbl(xf.TotalClaim) > 0 Then
            Log("Warning: GLR recommends no payment but claim is " + CDbl(xf.TotalClaim).ToString("c"))
          End If
        End If
      End If

      Dim body As XmlElement = xf.GLRBodyElement
      If body Is Nothing OrElse body.ChildNodes.Count = 0 Then
        Log("Warning: General Loss Report remarks is empty")
      End If

      If xf.SettingRoofAnnotations = False Then
        Log("Warning: Print | Estimate Reports | Sketch | 'Print Roof Annotations' should be checked")
      End If

      If xf.SettingPrintProposed = False Then
        Log("Warning: Print | Estimate Reports | Sketch | 'Print Proposed' should be checked")
      End If

      Dim sl As XmlElement = xf.SketchDocumentsElement
      If sl IsNot Nothing Then
        For Each doc As XmlElement In sl
          For Each se As XmlElement In doc.ChildNodes
            If se.Name = "SKETCHVIEW" Then
              If se.GetAttribute("name") = "Default Print View" Then
                ' displayFlags is read as a Long and masked with the HideAnnotations flag; only
                ' the view named "Default Print View" is tested.
                If (CLng(se.GetAttribute("displayFlags")) And XactFile.SketchPrintFlag.HideAnnotations) <> 0 Then
                  Log("Warning: Sketch '" + doc.GetAttribute("name") +
                      "' Print | Estimate Reports | Sketch | Edit Default View | 'Annotations' should be checked")
                End If
              End If
            ElseIf se.Name = "SKETCHSTRUCTURE" Then
              If se.GetAttribute("name") = "Proposed" Then
                For Each se2 As XmlElement In se.ChildNodes
                  ' Within the "Proposed" structure, each level that has a SKETCHROOF child but no
                  ' SKETCHARROW child is reported.
                  If se2("SKETCHROOF") IsNot Nothing AndAlso se2("SKETCHARROW") Is Nothing Then
                    Log("Warning: Sketch '" + doc.GetAttribute("name") + "', Level '" _
                        + se2.GetAttribute("name") + "', Roof with no Arrow indicating storm direction.  If applicable, test square locations and/or damage should be indicated as well.")
                  End If
                Next
              End If
            End If
          Next

          ' documentPrefs is a packed string read through ExtractProperty. The roof defaults warn
          ' if any one of the five values differs from the expected setting.
          Dim sk As String = doc.GetAttribute("documentPrefs")

          ' Doc Preferences, Options | Preferences | Document
          If xf.ExtractProperty(sk, "AutoCalcRoofWaste") = "0" _
              OrElse xf.ExtractProperty(sk, "AutoCalcRoofWasteNote") = "0" _
              OrElse xf.ExtractProperty(sk, "AutoCalcRoofWasteStarter") = "1" _
              OrElse xf.ExtractProperty(sk, "AutoCalcRoofWasteRakeStarter") = "1" _
              OrElse xf.ExtractProperty(sk, "AutoCalcRoofWasteRidgeHipCap") = "1" Then
            Log("Warning: Sketch '" + doc.GetAttribute("name") + "' Options | Preferences | Document, Roof Defaults should be [X] Auto Calculate Roof Waste [ ] Ridge/Hip [ ] Eave Starter [ ] Rake Starter [X] Show Roof Waste Notes")
          End If

          ' Warns when openings are ignored ("1") or when the deduct value is anything other than
          ' "0"; the window check below follows the same rule.
          If xf.ExtractProperty(sk, "DoorIgnoreOpening") = "1" OrElse xf.ExtractProperty(sk, "DoorDeductOpening") <> "0" Then
            Log("Warning: Sketch '" + doc.GetAttribute("name") +
                "' Options | Preferences | Door and Windows Defaults, Deduct Doors > 0 sf")
          End If

          If xf.ExtractProperty(sk, "WindowIgnoreOpening") = "1" OrElse xf.ExtractProperty(sk, "WindowDeductOpening") <> "0" Then
            Log("Warning: Sketch '" + doc.GetAttribute("name") +
                "' Options | Preferences | Door and Windows Defaults, Deduct Windows > 0 sf")
          End If
        Next
      End If


      ' Estimate items
      Dim LineNumber As Integer = 0
      ' The counter and flags start at zero and False here and are filled in by the recursive
      ' ReviewEstimate calls.
      Dim NeedResequence As Boolean = False
      Dim HasDumpster As Boolean = False
      ReviewEstimate(xf.EstimateElement, LineNumber, NeedResequence, HasDumpster)

      If Not HasDumpster Then
        Log("Warning: There is no dumpster entry.  If a dumpster is required and not included within other costs, please add one.")
      End If

      If NeedResequence Then
        Log("Warning: Estimate needs to be resequenced")
      End If

      ' Labor Minimums
      Dim HasLaborMinimum As Boolean = False
      ' Any minimum whose doNotApply attribute is not "1" counts as applied.
      If Not xf.MinimumsElement Is Nothing Then
        For Each mEl As XmlElement In xf.MinimumsElement.ChildNodes
          If mEl.GetAttribute("doNotApply") <> "1" Then
            HasLaborMinimum = True
            Exit For
          End If
        Next
      End If

      If HasLaborMinimum Then
        Log("Error: Estimate Items | Labor Minimums, one or more labor minimums is applied at the estimate level.  Uncheck and add the item(s) within the estimate if a minimum is applicable.")
      End If


      ' Photos
      LineNumber = 0
      ' The counters are reused for photos: each image's imgOrder must equal its 1-based position,
      ' e.g. the third image must have imgOrder 3.
      NeedResequence = False
      Dim HasClaimProcessLetter As Boolean = False

      If (Not xf.ImagesElement Is Nothing) Then
        For Each el As XmlElement In xf.ImagesElement
          LineNumber += 1
          If CDbl(el.GetAttribute("imgOrder")) <> LineNumber Then NeedResequence = True
          ' The letter is detected by "Claim Process" in either the image type or its description,
          ' without regard to case.
          If InStr(el.GetAttribute("type"), "Claim Process", CompareMethod.Text) > 0 Then HasClaimProcessLetter = True
          Dim DescEl As XmlElement = el.Item("DESC")
          If DescEl Is Nothing Then
            Log("Warning: Photo " + el.GetAttribute("imgOrder") + " has no description")
          Else
            If InStr(DescEl.InnerText, "Claim Process", CompareMethod.Text) > 0 Then HasClaimProcessLetter = True
          End If
        Next
      End If

      ' Zero here means there is no images element or it has no children.
      If LineNumber = 0 Then
        Log("Warning: No photos")
      End If

      If Not HasClaimProcessLetter Then
        Log("Warning: No photo of claim process letter")
      End If

      If NeedResequence Then
        Log("Warning: Photos need to be resequenced")
      End If

      ' Valuation and Reserve

      If xf.TotalLoss <> "" AndAlso CDbl(xf.TotalLoss) > 50000 Then
        ' Only a numeric total above 50,000 triggers the reminder; a blank total is skipped before
        ' CDbl.
        Log("REMINDER: Valuation and Reserve required over $50,000")
      End If

      Log("Done")
      CloseXactFile()
    Catch ex As Exception
      Log("Program Error - Review NOT Complete: " + ex.Message)
      CloseXactFile()
    End Try

  End Sub

  Private Sub Log(s As String)
    ' Every finding and status line reaches the user only through this text box, one line per
    ' call.
    ResultsTextBox.AppendText(s + vbCrLf)
  End Sub


  Private Sub Print()
    ' GetTempFileName creates an empty file, which is deleted so its unique name can be reused
    ' with a .txt extension. The shell then opens the file through the "print" verb registered for
    ' text files.
    Dim tempFile As String = System.IO.Path.GetTempFileName
    System.IO.File.Delete(tempFile)
    tempFile = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(tempFile),
    System.IO.Path.GetFileNameWithoutExtension(tempFile) + ".txt")
    Dim writer As New System.IO.StreamWriter(tempFile)
    Try
      writer.Write(ResultsTextBox.Text)
    Finally
      writer.Close()
    End Try

    ' now execute the shell
    Dim printProcessInfo As New ProcessStartInfo
    With printProcessInfo
      .FileName = tempFile
      .Verb = "print"
      .UseShellExecute = True
    End With
    Process.Start(printProcessInfo)

  End Sub

  Private Sub MainForm_DragDrop(sender As Object, e As DragEventArgs) Handles MyBase.DragDrop
    ClearLog()
    ' Only the first ClearLog runs per drop, so the results of all files dropped together
    ' accumulate in one log in drop order.
    Dim fn() As String = e.Data.GetData("FileDrop", True)
    For i = 0 To fn.Length - 1
      Review(fn(i))
    Next
  End Sub

  Private Sub MainForm_DragEnter(sender As Object, e As DragEventArgs) Handles MyBase.DragEnter
    ' Only file drops are accepted; any other data shows the no-drop cursor.
    If (e.Data.GetDataPresent(DataFormats.FileDrop, True)) Then
      e.Effect = DragDropEffects.All
    Else
      e.Effect = DragDropEffects.None
    End If
  End Sub

  Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Dim v As FileVersionInfo = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location)
    VersionLabel.Text = Application.ProductVersion + ", " + v.LegalCopyright + ", " + v.CompanyName

    ' Registered at load so it is in place for any later failure to bind an assembly.
    AddHandler AppDomain.CurrentDomain.AssemblyResolve, _
  New ResolveEventHandler(AddressOf MyResolveEventHandler)
  End Sub

  ''' <summary>
  ''' Compares the simple name of each assembly this program references with the simple name being
  ''' requested. On a match, the DLL of that name is loaded from a fixed installation folder and
  ''' returned.
  ''' </summary>
  Public Function MyResolveEventHandler(ByVal sender As Object, _
  ByVal args As System.ResolveEventArgs) As Assembly
    ' This handler is called only when the common language runtime tries to bind to the assembly and fails.

    ' Retrieve the list of referenced assemblies in an array of AssemblyName.
    Dim objExecutingAssemblies As Assembly
    objExecutingAssemblies = Assembly.GetExecutingAssembly()
    Dim arrReferencedAssmbNames As AssemblyName() = objExecutingAssemblies.GetReferencedAssemblies()

    ' Loop through the array of referenced assembly names.
    Dim strAssmbName As AssemblyName
    For Each strAssmbName In arrReferencedAssmbNames

      ' Look for the name of the requested assembly among the references,
      ' and load it from the installation folder. 
      If (strAssmbName.FullName.Substring(0, strAssmbName.FullName.IndexOf(",")) = _
          args.Name.Split(","c)(0)) Then

        Dim strTempAssmbPath As String = "C:\Program Files (x86)\Xactware\Xactimate28\CORE\" & _
            args.Name.Split(","c)(0) + ".dll"

        ' Load the assembly from the specified path.
        Dim MyAssembly As Assembly = Assembly.LoadFrom(strTempAssmbPath)

        ' Return the loaded assembly.
        Return MyAssembly
      End If

    Next

    ' Names that are not among this assembly's references are left unresolved by returning
    ' Nothing.
    Return Nothing

  End Function 'MyResolveEventHandler

End Class
