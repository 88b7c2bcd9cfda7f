Imports System.Xml
Imports Xunit

''' <summary>
''' The review rules, a group of cases a test. Each case drops the kept document with one change
''' and names every line between "Reviewing" and "Done". The kept document itself passes every
''' rule, and holds the passing forms: a four-line header, a taxOP of "neither" and a tax with
''' none, a nonzero deductible beside a zero one, displayFlags 4095, a level with no roof, a 100%
''' DISHA item with its note, and a claim process letter named in a photo's description.
''' </summary>
Public Class RuleTests

  ''' <summary>
  ''' Logged when no line uses DUMP; most estimate cases end with Dumpster() so their expected lines
  ''' can leave this warning out.
  ''' </summary>
  Const NoDumpster As String = "Warning: There is no dumpster entry.  If a dumpster is required and not included within other costs, please add one."

  ''' <summary>
  ''' LineNum must follow on from the lines before it, or the resequencing warning joins the
  ''' expected lines, as the first EstimateItemRules case shows.
  ''' </summary>
  Function Dumpster(LineNum As Integer) As String
    Return Group("Dumpster", Items(Line("DUMP", LineNum)))
  End Function

  Function Note(Text As String) As String
    Return "<ITEM type='N'><ITEM_NOTE><NOTE>" + Text + "</NOTE></ITEM_NOTE></ITEM>"
  End Function

  <Fact>
  Public Sub HeaderRules()
    ' The unchanged document must give no findings, so each later expected array names only what
    ' its one change brings.
    Assert.Empty(Findings(Sub(d) Return))
    ' Profile AZ is an error with the kept header, but the next case shows AZ passes once the
    ' header name is Auto-Owners; that name with the kept profile is a different error.
    Assert.Equal({"Error: Company header is not correct"}, Findings(Sub(d) SetAttribute(d, "//PROJECT_INFO", "profile", "AZ")))
    Assert.Empty(Findings(Sub(d)
                            SetAttribute(d, "//PROJECT_INFO", "profile", "AZ")
                            SetAttribute(d, "//COMPANY_HEADER", "name", "Auto-Owners Insurance Company")
                          End Sub))
    Assert.Equal({"Error: Use ""Auto Owners Insurance"" profile for company ""Auto-Owners Insurance Company"""},
                 Findings(Sub(d) SetAttribute(d, "//COMPANY_HEADER", "name", "Auto-Owners Insurance Company")))
    ' A profile of XX is only a warning, not the header error.
    Assert.Equal({"Warning: Profile should be 'Carrier'"}, Findings(Sub(d) SetAttribute(d, "//PROJECT_INFO", "profile", "XX")))
    ' Four entries each followed by the \0d separator, the last included, are enough for the
    ' warning, whose text names blank lines at the end as one cause.
    Assert.Equal({"Warning: Company header Info section is longer than 4 lines.  This sometimes causes the Photo Sheet to print only 1 per page.  Make sure you don't repeat the company name and make sure there are no blank lines at the end of the header."},
                 Findings(Sub(d) d.SelectSingleNode("//COMPANY_HEADER/INFO").InnerText = "Carrier\0d1 Main St\0dTown\0d555-0100\0d"))
  End Sub

  <Fact>
  Public Sub PrintAndClaimParameterRules()
    ' Blanking one description names that operation; removing LINDETAILOPTS entirely gives the
    ' single all-blank error instead of one per operation.
    Assert.Equal({"Error: Print | Estimate Reports | Line Item Detail, Operation description for Remove(-) is blank"},
                 Findings(Sub(d) SetAttribute(d, "//LINDETAILOPTS", "remove", "")))
    Assert.Equal({"Error: Print | Estimate Reports | Line Item Detail, Operation descriptions are all blank"},
                 Findings(Sub(d) Remove(d, "//LINDETAILOPTS")))
    Assert.Equal({"Error: Claim Info | Parameters | Check 'Depreciate Material'",
                  "Error: Claim Info | Parameters | Check 'Depreciate Non-Material'",
                  "Error: Claim Info | Parameters | Uncheck 'Depreciate Removal'",
                  "Error: Claim Info | Parameters | Check 'Depreciate Overhead and Profit'",
                  "Error: Claim Info | Parameters | Check 'Depreciate Sales Tax'"},
                 Findings(Sub(d)
                            ' depAddOns is the flag whose message names Overhead and Profit;
                            ' Assert.Equal compares order, so the removal error is expected third,
                            ' as the review logs it, not last as the edits set it.
                            For Each Flag In {"depMat", "depNonMat", "depAddOns", "depTaxes"}
                              SetAttribute(d, "//PARAMS", Flag, "0")
                            Next
                            SetAttribute(d, "//PARAMS", "depRemoval", "1")
                          End Sub))
    ' Only the jurisdiction name changes; the value Total Tax is what is expected to bring the
    ' warning.
    Assert.Equal({"Warning: Claim Info | Parameters | Pricing | Tax Jurisdiction may be incorrect.  'Total Tax' should only be used in special circumstances.  Verify if using something other than simple percent."},
                 Findings(Sub(d) SetAttribute(d, "//PARAMS", "taxJurisdiction", "Total Tax")))
    ' The expected month is built as Document builds the price list suffix, so both follow the
    ' current culture; with 2025-06-15 inspected, an English culture wants JUN25, and MAY25 fails.
    Assert.Equal({"Error: Price list should match the date inspected (" + CDate("2025-06-15").ToString("MMMyy").ToUpper() + ")"},
                 Findings(Sub(d) SetAttribute(d, "//PARAMS", "priceList", "MIGR8X_MAY25")))
    ' With dateInspected blank the price list can't be checked, so only a warning appears and no
    ' price list error, though the suffix still ends in the month.
    Assert.Equal({"Warning: Claim Info | Insured Info | Date inspected is needed to verify the price list"},
                 Findings(Sub(d) SetAttribute(d, "//ADM", "dateInspected", "")))
    ' The XPath picks the Material tax only; the kept value is Neither, and Both brings the error.
    Assert.Equal({"Error: Claim Info | Parameters | Sales Tax 'Material' Tax Type should be set to 'Neither'"},
                 Findings(Sub(d) SetAttribute(d, "//TAX[@type='Material']", "taxOP", "Both")))
  End Sub

  <Fact>
  Public Sub DeductibleAndLossReportRules()
    ' The kept document passes with one zero deductible already; setting COV2's to 0 as well is
    ' expected to warn.
    Assert.Equal({"Warning: Deductible not specified"}, Findings(Sub(d) SetAttribute(d, "//COVERAGE[@id='COV2']", "deductible", "0")))
    ' Removing ADMIN, blanking reportNum and a reportNum of 0 are three separate errors; zero is
    ' not treated as blank.
    Assert.Equal({"Error: GLR Admin details are empty"}, Findings(Sub(d) Remove(d, "//GENERAL_LOSS/ADMIN")))
    Assert.Equal({"Error: GLR Report Number is blank"}, Findings(Sub(d) SetAttribute(d, "//GENERAL_LOSS/ADMIN", "reportNum", "")))
    Assert.Equal({"Error: GLR Report Number is zero"}, Findings(Sub(d) SetAttribute(d, "//GENERAL_LOSS/ADMIN", "reportNum", "0")))
    ' isFinal 0 marks the report as a status report.
    Assert.Equal({"Warning: GLR is marked as a Status Report"}, Findings(Sub(d) SetAttribute(d, "//GENERAL_LOSS/ADMIN", "isFinal", "0")))
    Assert.Equal({"Error: GLR Recommendation details are empty"}, Findings(Sub(d) Remove(d, "//RECOMMEND")))
    ' The kept RECOMMEND asks for payment, so a zero solTotalClaim contradicts it.
    Assert.Equal({"Warning: GLR recommends payment but claim is $0"}, Findings(Sub(d) SetAttribute(d, "//COVERAGE_LOSS", "solTotalClaim", "0")))
    Assert.Equal({"Warning: GLR recommends RCV payment"}, Findings(Sub(d) SetAttribute(d, "//RECOMMEND", "amountType", "RCV")))
    ' The expected amount is formatted as currency in the current culture, as the review formats
    ' the kept claim total.
    Assert.Equal({"Warning: GLR recommends no payment but claim is " + CDbl("500").ToString("c")},
                 Findings(Sub(d) SetAttribute(d, "//RECOMMEND", "recommend", "NoPayment")))
    ' Removing every child of NOTES, not NOTES itself, is enough for the empty remarks warning.
    Assert.Equal({"Warning: General Loss Report remarks is empty"}, Findings(Sub(d) Remove(d, "//GENERAL_LOSS/NOTES/*")))
  End Sub

  <Fact>
  Public Sub SketchRules()
    Assert.Equal({"Warning: Print | Estimate Reports | Sketch | 'Print Roof Annotations' should be checked",
                  "Warning: Print | Estimate Reports | Sketch | 'Print Proposed' should be checked"},
                 Findings(Sub(d)
                            ' Both options cleared give two warnings, roof annotations first.
                            SetAttribute(d, "//SKTOPTS", "roofAnnotations", "0")
                            SetAttribute(d, "//SKTOPTS", "proposedLevImgs", "0")
                          End Sub))
    ' The kept 4095 passes; 4097 is expected to give only the Annotations warning, naming the
    ' sketch House.
    Assert.Equal({"Warning: Sketch 'House' Print | Estimate Reports | Sketch | Edit Default View | 'Annotations' should be checked"},
                 Findings(Sub(d) SetAttribute(d, "//SKETCHVIEW", "displayFlags", "4097")))
    ' The message names level Roof, so the kept arrow belongs to that roof level; the other level,
    ' having no roof, stays silent.
    Assert.Equal({"Warning: Sketch 'House', Level 'Roof', Roof with no Arrow indicating storm direction.  If applicable, test square locations and/or damage should be indicated as well."},
                 Findings(Sub(d) Remove(d, "//SKETCHARROW")))
    Assert.Equal({"Warning: Sketch 'House' Options | Preferences | Document, Roof Defaults should be [X] Auto Calculate Roof Waste [ ] Ridge/Hip [ ] Eave Starter [ ] Rake Starter [X] Show Roof Waste Notes",
                  "Warning: Sketch 'House' Options | Preferences | Door and Windows Defaults, Deduct Doors > 0 sf",
                  "Warning: Sketch 'House' Options | Preferences | Door and Windows Defaults, Deduct Windows > 0 sf"},
                 Findings(Sub(d)
                            Dim Prefs As XmlElement = d.SelectSingleNode("//SKETCHDOCUMENT")
                            ' documentPrefs is one string of name:value pairs; each Replace
                            ' changes one kept value, so the kept string must hold RidgeHipCap:0,
                            ' DoorDeductOpening:0 and WindowIgnoreOpening:0 exactly, or the edit
                            ' does nothing and no warning appears.
                            Prefs.SetAttribute("documentPrefs", Prefs.GetAttribute("documentPrefs").Replace("RidgeHipCap:0", "RidgeHipCap:1").Replace("DoorDeductOpening:0", "DoorDeductOpening:2").Replace("WindowIgnoreOpening:0", "WindowIgnoreOpening:1"))
                          End Sub))
  End Sub

  <Fact>
  Public Sub EstimateItemRules()
    Assert.Equal({"Warning: Estimate needs to be resequenced"}, Findings(Estimate(Items(Line("RFG", 1, "age='5' depType='A'")), Dumpster(3))))
    ' The sumRef MIN is reported as RFGMIN, and TREEHR1 below as DMOTREEHR; expected messages use
    ' the names the review shows, not the sumRef.
    Assert.Equal({"Error: Estimate line 1 RFGMIN, Minimum charges should not be used.  Replace with a corresponding number of labor hours and add any necessary material or equipment."},
                 Findings(Estimate(Items(Line("MIN", 1)), Dumpster(2))))
    Assert.Equal({"Error: Estimate line 1 RFG300 use the version that does not include felt, then add felt separately."},
                 Findings(Estimate(Items(Line("RFG300", 1, "age='5' depType='A'")), Dumpster(2))))
    ' Outside a Tree Debris group TREEHR1 gives both errors, the disposal one first.
    Assert.Equal({"Error: Estimate line 1 DMOTREEHR contains disposal costs. If this is to remove from a structure use DMOTREELHR instead.  Otherwise, this should be tied to ""Tree Debris"" coverage.",
                  "Error: Estimate line 1 DMOTREEHR should be placed in a group called ""Tree Debris"""},
                 Findings(Estimate(Items(Line("TREEHR1", 1)), Dumpster(2))))
    ' The lowercase tree debris group passes, so group names match regardless of case; TREE passes
    ' in either tree group.
    Assert.Empty(Findings(Estimate(Group("tree debris", Items(Line("TREEHR2", 1), Line("TREE", 2))), Group("Tree Off Structure", Items(Line("TREE", 3))),
                                   Group("Gutters", Items(Line("GUT", 4))), Dumpster(5))))
    ' The same items ungrouped: TREE is only a warning, GUT and DUMP are errors, and the DUMP line
    ' keeps NoDumpster away.
    Assert.Equal({"Warning: Estimate line 1 Unless you are replacing the tree this item should be placed in a group called ""Tree Debris"" or ""Tree Off Structure"" as appropriate.",
                  "Error: Estimate line 2 Should be placed in a group called ""Gutters and Downspouts""",
                  "Error: Estimate line 3 Should be placed in a group called ""Dumpster"""},
                 Findings(Estimate(Items(Line("TREE", 1), Line("GUT", 2), Line("DUMP", 3)))))
    ' A Dumpster group ahead of Gutters breaks the last-group rule; every other case puts it last.
    Assert.Equal({"Error: Group ""Dumpster"" should be the last group in it's related coverage (Dwelling, Other Structures, etc.)"},
                 Findings(Estimate(Dumpster(1), Group("Gutters", Items(Line("GUT", 2))))))
    ' With no DUMP line anywhere, NoDumpster is the only finding.
    Assert.Equal({NoDumpster}, Findings(Estimate(Items(Line("RFG", 1, "age='5' depType='A'")))))
    ' A missing age and an age of 0 both count as not specified; nonOP 1 keeps USR from the O&P
    ' warning.
    Assert.Equal({"Warning: Estimate line 1 age not specified", "Warning: Estimate line 2 age not specified"},
                 Findings(Estimate(Items(Line("RFG", 1, "depType='A'"), Line("USR", 2, "age='0' nonOP='1'")), Dumpster(3))))
    ' USR and BID can't use age, DISHA wants percent at 100, and the fourth item, ordinary roofing
    ' by percent at 50, is an error asking for age.
    Assert.Equal({"Warning: Estimate line 1 USR MISC can not be depreciated by age.  If depreciation is applicable change depreciation type to percent or amount.",
                  "Warning: Estimate line 2 BIDITEM can not be depreciated by age.  If depreciation is applicable change depreciation type to percent or amount.",
                  "Warning: Estimate line 3 ELS DISHA should be depreciated by percent at 100% (Payable as incurred)",
                  "Error: Estimate line 4 change depreciation type to age"},
                 Findings(Estimate(Items(Line("USR", 1, "age='1' depType='A' nonOP='1'"), Line("BID", 2, "depType='A'"),
                                         Line("DISHA", 3, "age='1' depType='A'"), Line("RFG", 4, "age='1' depType='P' dep='50'")), Dumpster(5))))
    ' Percent at 100 with no note after it is an error for any item, DISHA included.
    Assert.Equal({"Error: Estimate line 1 depreciated at 100% requires a text note (e.g. 'Payable as incurred')",
                  "Error: Estimate line 2 depreciated at 100% requires a text note (e.g. 'Payable as incurred')"},
                 Findings(Estimate(Items(Line("RFG", 1, "age='1' depType='P' dep='100'"), Line("DISHA", 2, "age='1' depType='P' dep='100'")), Dumpster(3))))
    ' USR without nonOP warns about O&P; the next case is silent once overhead is 0 and profit
    ' blank.
    Assert.Equal({"Warning: Estimate line 1 USER MISC item should probably be excluded from O&P"},
                 Findings(Estimate(Items(Line("USR", 1, "age='1'")), Dumpster(2))))
    Assert.Empty(Findings(Sub(d)
                            ' Estimate returns an action, so it runs on d here before the PARAMS
                            ' edits change the same document.
                            Estimate(Items(Line("USR", 1, "age='1'")), Dumpster(2))(d)
                            SetAttribute(d, "//PARAMS", "overhead", "0")
                            SetAttribute(d, "//PARAMS", "profit", "")
                          End Sub))
    Assert.Equal({"Error: Estimate line 1 Auto Waste is not calculated.  You can only use variables such as SQ or F1SQ + F2SQ"},
                 Findings(Estimate(Items(Line("RFG", 1, "age='5' depType='A'"),
                                         Note("Waste: The roof waste % is not available.")), Dumpster(2))))
    ' A DISHA in a later group, Dish, doesn't satisfy DISHRS; the last case, with DISHA first in
    ' the same list, passes.
    Assert.Equal({"Error: Estimate line 1 ELS DISHRS (Dish Detach & Reset) also requires ELS DISHA (Dish Alignment)"},
                 Findings(Estimate(Items(Line("DISHRS", 1)), Group("Dish", Items(Line("DISHA", 2, "age='1' depType='P' dep='100'"),
                                                                                  Note("Payable as incurred"))), Dumpster(3))))
    Assert.Empty(Findings(Estimate(Items(Line("DISHA", 1, "age='1' depType='P' dep='100'"), Note("Payable as incurred"),
                                         Line("DISHRS", 2)), Dumpster(3))))
  End Sub

  <Fact>
  Public Sub MinimumPhotoAndValuationRules()
    ' doNotApply 0 on MINIMUM counts as a minimum applied at the estimate level.
    Assert.Equal({"Error: Estimate Items | Labor Minimums, one or more labor minimums is applied at the estimate level.  Uncheck and add the item(s) within the estimate if a minimum is applicable."},
                 Findings(Sub(d) SetAttribute(d, "//MINIMUM", "doNotApply", "0")))
    ' imgOrder 3 on the second photo breaks the photo sequence.
    Assert.Equal({"Warning: Photos need to be resequenced"}, Findings(Sub(d) SetAttribute(d, "//IMAGE[2]", "imgOrder", "3")))
    ' The second photo without DESC is reported as Photo 2.
    Assert.Equal({"Warning: Photo 2 has no description"}, Findings(Sub(d) Remove(d, "//IMAGE[2]/DESC")))
    ' Renaming the description that named the letter brings the warning; the next case shows the
    ' IMAGE type attribute can name it instead.
    Assert.Equal({"Warning: No photo of claim process letter"}, Findings(Sub(d) d.SelectSingleNode("//IMAGE/DESC").InnerText = "Roof"))
    Assert.Empty(Findings(Sub(d)
                            d.SelectSingleNode("//IMAGE/DESC").InnerText = "Roof"
                            SetAttribute(d, "//IMAGE", "type", "claim process letter")
                          End Sub))
    ' No IMAGE at all gives both warnings, the no-photos one first.
    Assert.Equal({"Warning: No photos", "Warning: No photo of claim process letter"}, Findings(Sub(d) Remove(d, "//IMAGE")))
    ' A total loss one cent over 50000 gives the reminder while exactly 50000 is silent, so the
    ' limit must be exceeded.
    Assert.Equal({"REMINDER: Valuation and Reserve required over $50,000"}, Findings(Sub(d) SetAttribute(d, "//COVERAGE_LOSS", "solTotalLoss", "50000.01")))
    Assert.Empty(Findings(Sub(d) SetAttribute(d, "//COVERAGE_LOSS", "solTotalLoss", "50000")))
  End Sub
End Class
