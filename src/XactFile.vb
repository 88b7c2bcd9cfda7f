' Opens an estimate package. The constructor unpacks the zip archive into a fresh temporary
' folder; when the archive holds an encrypted inner document, it decrypts and unpacks that as
' well, then loads XACTDOC.XML into an XmlDocument that every property reads. The properties walk
' fixed element paths under the XACTDOC root and return attribute text, flags parsed from "1", or
' whole elements for callers to explore further. Call Close when done, since only Close removes
' the temporary folder; after Close, the loaded document stays readable in memory but the
' extracted files are gone.
Imports <xmlns:exp="urn:schemas-xactware.com:experience-5-0">
Imports System.Xml
Imports System.IO
Imports ESXCLib
Imports System.IO.Compression

Public Class XactFile

    Dim TmpFolderName As String
    Dim xmlDoc As XmlDocument

    Public Sub New(ByVal FileName As String)
        ' GetTempFileName creates an empty file with a unique name; deleting it and creating a
        ' directory at the same path reuses that name as a private folder.
        TmpFolderName = System.IO.Path.GetTempFileName
        System.IO.File.Delete(TmpFolderName)
        System.IO.Directory.CreateDirectory(TmpFolderName)
        Try
            ' ExtractToDirectory throws if an entry would overwrite an existing file, so the inner
            ' extraction below fails when it repeats a name already unpacked from the outer
            ' archive.
            ZipFile.ExtractToDirectory(FileName, TmpFolderName)
            Dim XactDocZipXmlFileName As String = Path.Combine(TmpFolderName, "XACTDOC.ZIPXML")
            ' The decrypted inner archive is unpacked into the same folder so that XACTDOC.XML is
            ' found at one path in both layouts; without XACTDOC.ZIPXML, the file must come
            ' straight from the outer archive.
            If System.IO.File.Exists(XactDocZipXmlFileName) Then
                Dim XactDocZipFileName As String = Path.Combine(TmpFolderName, "XACTDOC.ZIP")
                ESXCLib.ESXCLib.DecryptToFile(XactDocZipXmlFileName, XactDocZipFileName)
                ZipFile.ExtractToDirectory(XactDocZipFileName, TmpFolderName)
            End If
            xmlDoc = New XmlDocument
            xmlDoc.Load(Path.Combine(TmpFolderName, "XACTDOC.XML"))
        Catch
            ' No instance exists on which Close could be called, so the folder is removed here.
            System.IO.Directory.Delete(TmpFolderName, True)
            ' Throw with no argument rethrows the original exception with its stack trace intact.
            Throw
        End Try
    End Sub

    Public Sub Close()
        ' A recursive Delete throws if the folder no longer exists, so a second call to Close
        ' fails.
        System.IO.Directory.Delete(TmpFolderName, True)
    End Sub

    Public ReadOnly Property XactXmlDoc As System.Xml.XmlDocument
        Get
            Return xmlDoc
        End Get
    End Property

    Public ReadOnly Property Profile As String
        Get
            ' Indexing an XmlElement by name returns the first child with that name, or Nothing;
            ' if any element on the path is absent, the next step dereferences Nothing and throws
            ' NullReferenceException. The same holds for every path-walking property that has no
            ' explicit check.
            Return xmlDoc("XACTDOC")("PROJECT_INFO").GetAttribute("profile")
        End Get
    End Property

    Public ReadOnly Property ParamDepreciateMaterial As Boolean
        Get
            ' Only the exact text "1" counts as True; "0", "true" and a missing attribute all
            ' yield False.
            Return xmlDoc("XACTDOC")("PARAMS").GetAttribute("depMat") = "1"
        End Get
    End Property

    Public ReadOnly Property ParamDepreciateNonMaterial As Boolean
        Get
            Return xmlDoc("XACTDOC")("PARAMS").GetAttribute("depNonMat") = "1"
        End Get
    End Property

    Public ReadOnly Property ParamDepreciateRemoval As Boolean
        Get
            Return xmlDoc("XACTDOC")("PARAMS").GetAttribute("depRemoval") = "1"
        End Get
    End Property

    Public ReadOnly Property ParamDepreciateTaxes As Boolean
        Get
            Return xmlDoc("XACTDOC")("PARAMS").GetAttribute("depTaxes") = "1"
        End Get
    End Property

    Public ReadOnly Property ParamDepreciateOverheadAndProfit As Boolean
        Get
            Return xmlDoc("XACTDOC")("PARAMS").GetAttribute("depAddOns") = "1"
        End Get
    End Property

    Public ReadOnly Property ParamOverhead As String
        Get
            ' Overhead and profit come back as raw attribute text, so callers do their own numeric
            ' conversion.
            Return xmlDoc("XACTDOC")("PARAMS").GetAttribute("overhead")
        End Get
    End Property

    Public ReadOnly Property ParamProfit As String
        Get
            Return xmlDoc("XACTDOC")("PARAMS").GetAttribute("profit")
        End Get
    End Property

    Public ReadOnly Property PriceList As String
        Get
            Return xmlDoc("XACTDOC")("PARAMS").GetAttribute("priceList")
        End Get
    End Property

    Public ReadOnly Property TaxJurisdiction As String
        Get
            Return xmlDoc("XACTDOC")("PARAMS").GetAttribute("taxJurisdiction")
        End Get
    End Property

    Public ReadOnly Property CompanyHeaderElement As XmlElement
        Get
            Return xmlDoc("XACTDOC")("PARAMS")("COMPANY_HEADER")
        End Get
    End Property

    Public ReadOnly Property CompanyHeaderInfo As String
        Get
            ' This getter and CompanyHeaderName return empty text for a missing COMPANY_HEADER or
            ' INFO, although a missing PARAMS still throws inside CompanyHeaderElement; that
            ' getter is walked again on each use.
            If CompanyHeaderElement Is Nothing Then Return ""
            Dim ElInfo As XmlElement = CompanyHeaderElement("INFO")
            If ElInfo Is Nothing Then Return ""
            Return ElInfo.InnerText
        End Get
    End Property

    Public ReadOnly Property CompanyHeaderName As String
        Get
            If CompanyHeaderElement Is Nothing Then Return ""
            Return CompanyHeaderElement.GetAttribute("name")
        End Get
    End Property

    Public ReadOnly Property DateOfLoss As String
        Get
            Return xmlDoc("XACTDOC")("ADM").GetAttribute("dateOfLoss")
        End Get
    End Property

    Public ReadOnly Property DateInspected As String
        Get
            Return xmlDoc("XACTDOC")("ADM").GetAttribute("dateInspected")
        End Get
    End Property

    Public ReadOnly Property GLRElement As XmlElement
        Get
            Return xmlDoc("XACTDOC")("CLAIM_INFO")("GENERAL_LOSS")
        End Get
    End Property

    Public ReadOnly Property GLRAdminElement As XmlElement
        Get
            ' The check covers only a missing GENERAL_LOSS; GLRIsFinal and the properties after it
            ' walk the full path with no checks.
            If GLRElement Is Nothing Then Return Nothing
            Return GLRElement("ADMIN")
        End Get
    End Property

    Public ReadOnly Property GLRRecommendElement As XmlElement
        Get
            If GLRElement Is Nothing Then Return Nothing
            Return GLRElement("RECOMMEND")
        End Get
    End Property

    Public ReadOnly Property GLRIsFinal As Boolean
        Get
            Return xmlDoc("XACTDOC")("CLAIM_INFO")("GENERAL_LOSS")("ADMIN").GetAttribute("isFinal") = "1"
        End Get
    End Property

    Public ReadOnly Property GLRReportNumber As String
        Get
            Return xmlDoc("XACTDOC")("CLAIM_INFO")("GENERAL_LOSS")("ADMIN").GetAttribute("reportNum")
        End Get
    End Property

    Public ReadOnly Property GLRPaymentType As String
        Get
            Return xmlDoc("XACTDOC")("CLAIM_INFO")("GENERAL_LOSS")("RECOMMEND").GetAttribute("amountType")
        End Get
    End Property

    Public ReadOnly Property GLRRecommend As String
        Get
            Return xmlDoc("XACTDOC")("CLAIM_INFO")("GENERAL_LOSS")("RECOMMEND").GetAttribute("recommend")
        End Get
    End Property

    Public ReadOnly Property FileNumber As String
        Get
            Return xmlDoc("XACTDOC")("ADM").GetAttribute("fileNumber")
        End Get
    End Property

    Public ReadOnly Property ParamTaxesElement As XmlElement
        Get
            Return xmlDoc("XACTDOC")("PARAMS")("SALESTAXES")
        End Get
    End Property

    Public ReadOnly Property CoveragesElement As XmlElement
        Get
            Return xmlDoc("XACTDOC")("ADM")("COVERAGE_LOSS")("COVERAGES")
        End Get
    End Property

    Public ReadOnly Property EstimateElement As XmlElement
        Get
            Return xmlDoc("XACTDOC")("GROUP")
        End Get
    End Property

    Public ReadOnly Property GLRBodyElement As XmlElement
        Get
            Return xmlDoc("XACTDOC")("CLAIM_INFO")("GENERAL_LOSS")("NOTES")
        End Get
    End Property

    Public ReadOnly Property SettingRoofAnnotations As Boolean
        Get
            Return xmlDoc("XACTDOC")("PROJECT_SETTING")("SKTOPTS").GetAttribute("roofAnnotations") = "1"
        End Get
    End Property

    Public ReadOnly Property SettingPrintProposed As Boolean
        Get
            Return xmlDoc("XACTDOC")("PROJECT_SETTING")("SKTOPTS").GetAttribute("proposedLevImgs") = "1"
        End Get
    End Property

    Public ReadOnly Property SketchDocumentsElement As XmlElement
        Get
            Return xmlDoc("XACTDOC")("SKETCHDOCUMENTS")
        End Get
    End Property

    Public ReadOnly Property ImagesElement As XmlElement
        Get
            Return xmlDoc("XACTDOC")("IMAGES")
        End Get
    End Property

    Public ReadOnly Property OperationDescriptionsElement As XmlElement
        Get
            Return xmlDoc("XACTDOC")("PROJECT_SETTING")("LINDETAILOPTS")
        End Get
    End Property

    Public ReadOnly Property TotalLoss As String
        Get
            Return xmlDoc("XACTDOC")("ADM")("COVERAGE_LOSS").GetAttribute("solTotalLoss")
        End Get
    End Property

    Public ReadOnly Property TotalClaim As String
        Get
            Return xmlDoc("XACTDOC")("ADM")("COVERAGE_LOSS").GetAttribute("solTotalClaim")
        End Get
    End Property

    Public ReadOnly Property EmbeddedPLElement As XmlElement
        Get
            Return xmlDoc("XACTDOC")("EMBEDDED_PL")
        End Get
    End Property

    Public ReadOnly Property MinimumsElement As XmlElement
        Get
            If EmbeddedPLElement Is Nothing Then Return Nothing
            Return EmbeddedPLElement("MINIMUMS")
        End Get
    End Property

    Public Function RefItemElement(ByVal id As String) As XmlElement
        ' Scans the SUMITEMS children in document order and returns the first whose id equals the
        ' argument exactly, so a duplicate id resolves to the earliest element; Nothing means no
        ' match.
        For Each ItemEl As XmlElement In xmlDoc("XACTDOC")("EMBEDDED_PL")("SUMITEMS").ChildNodes
            If ItemEl.GetAttribute("id") = id Then Return ItemEl
        Next
        Return Nothing
    End Function

    Public Function CoverageElement(ByVal id As String) As XmlElement
        ' For id "3", this builds /XACTDOC/ADM/COVERAGE_LOSS/COVERAGES/COVERAGE[@id='3'] and
        ' returns the first matching node, or Nothing when none matches.
        Return xmlDoc.SelectSingleNode("/XACTDOC/ADM/COVERAGE_LOSS/COVERAGES/COVERAGE[@id='" & id & "']")
    End Function

    Public Function ExtractProperty(ByVal Properties As String, ByVal Name As String) As String
        ' For "a:1;b:2" with Name "b", splitting on ";" and then ":" returns "2". A field without
        ' a colon, a trailing ";" (which yields an empty field), a repeated name, or a Name that
        ' is not present all throw.
        Dim Fields As String() = Properties.Split(";")
        Dim Dictionary As New Dictionary(Of String, String)
        For Each Field As String In Fields
            Dim PropValue As String() = Field.Split(":")
            Dictionary.Add(PropValue(0), PropValue(1))
        Next
        Return Dictionary(Name)
    End Function

    Public Enum SketchPrintFlag
        ''' <summary>
        ''' 1 &lt;&lt; 12 is 4096, a single bit, so this flag can be combined with others using Or
        ''' and tested with And.
        ''' </summary>
        HideAnnotations = 1 << 12
    End Enum
End Class
