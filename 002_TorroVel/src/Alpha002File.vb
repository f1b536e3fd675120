' Reads mandate XML in the alpha.002.001.01 namespace into plain objects and passes them to
' another file class for output. ProcessFile asks Utils.File.LoadXMLAlphaFile for the document
' strings in the base class's FileStream and parses each one. It turns every MndtInfrm block into
' one Alpha002, which holds a GroupHeaderAlpha002 and a list of MandateInformation records.
' SaveFile only has data to pass on once ProcessFile has filled the collection: it picks an output
' class from TargetFileType, gives it that collection and returns its bytes. Every value is kept
' as the raw text read from the XML.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.Linq


''' <summary>
''' Holds the members to work with Authority To Debit files. 
''' </summary>
''' <remarks></remarks>
''' 
Public Class Alpha002File : Inherits File

    ''' <summary>
    ''' Filled by ProcessFile with one entry per MndtInfrm block across all loaded strings. It is
    ''' created empty in the constructor, so Add never meets Nothing unless a caller assigns Nothing
    ''' through the property.
    ''' </summary>
    Private mAlphaCollection As List(Of Alpha002)

    Public Sub New()

        MyBase.New()
        mAlphaCollection = New List(Of Alpha002)

    End Sub

    ''' <summary>
    ''' The setter replaces the list outright. ProcessFile appends to whichever list is current, so
    ''' a second call adds the same blocks again rather than starting over.
    ''' </summary>
    Public Property Alpha002Collection() As List(Of Alpha002)
        Get
            Return mAlphaCollection
        End Get
        Set(ByVal value As List(Of Alpha002))
            mAlphaCollection = value
        End Set
    End Property

    Public Overrides Sub ProcessFile()

        ' Every element lookup below is qualified with this namespace. Elements in another
        ' namespace or in none are not matched, so such a file yields no records.
        Dim ns As XNamespace = "urn:DMDD:xsd:alpha.002.001.01"
        Dim listOfUcFile As New List(Of String)()
        Dim XAlphaDoc As XDocument


        ' Each returned string is parsed as a separate XML document; this result replaces the
        ' empty list created above.
        listOfUcFile = Utils.File.LoadXMLAlphaFile(FileStream)
        For Each fileString As String In listOfUcFile
            ' XDocument.Parse throws on malformed text. That stops the loop and leaves records
            ' from earlier strings already in the collection.
            XAlphaDoc = XDocument.Parse(fileString)

            ' Descendants searches at any depth, so blocks are found wherever they sit under the
            ' root, in document order.
            For Each newMandateInformation As XElement In XAlphaDoc.Root.Descendants(ns + "MndtInfrm")
                ' One record per block, holding that block's header and mandates.
                Dim newAlpha002 As New Alpha002
                ' If a block holds several GrpHdr elements, each overwrites the previous one, so
                ' the last wins. With none, the empty header from the Alpha002 constructor stays.
                For Each GroupElement As XElement In newMandateInformation.Descendants(ns + "GrpHdr")
                    Dim newGroupHeaderAlpha002 As New GroupHeaderAlpha002()
                    ' Slash-separated names are passed to GetXMLNodeValue together with the
                    ' namespace and the header element. Each result is stored as text, so CreDtTm
                    ' is not turned into a date here.
                    newGroupHeaderAlpha002.MsgId = GetXMLNodeValue(GroupElement, ns, "MsgId")
                    newGroupHeaderAlpha002.CreationDateTime = GetXMLNodeValue(GroupElement, ns, "CreDtTm")
                    newGroupHeaderAlpha002.InitiatingPartyBIC = GetXMLNodeValue(GroupElement, ns, "InitgPty/Id/OrgId/BICOrBEI")
                    newGroupHeaderAlpha002.DebtorAgentBIC = GetXMLNodeValue(GroupElement, ns, "DbtrAgt/FinInstnId/BIC")
                    newGroupHeaderAlpha002.TransactionCode = GetXMLNodeValue(GroupElement, ns, "TxCd")
                    newGroupHeaderAlpha002.PaymentTypeServiceLevelInfoCode = GetXMLNodeValue(GroupElement, ns, "PmtTpInf/SvcLvl/Cd")
                    newGroupHeaderAlpha002.PaymentTypeLocalInstrumentCode = GetXMLNodeValue(GroupElement, ns, "PmtTpInf/LclInstrm/Cd")
                    newAlpha002.GroupHeaderAlpha002 = newGroupHeaderAlpha002

                Next
                ' Name matching is exact, so this picks up only MndtInf elements, not the
                ' enclosing MndtInfrm. Each one becomes a record appended in document order.
                For Each MandInfElement As XElement In newMandateInformation.Descendants(ns + "MndtInf")
                    Dim newMandateInformation1 As New MandateInformation()
                    newMandateInformation1.PaymentMethod = GetXMLNodeValue(MandInfElement, ns, "PmtMtd")
                    newMandateInformation1.SequenceType = GetXMLNodeValue(MandInfElement, ns, "SeqTp")
                    newMandateInformation1.DateOfSignature = GetXMLNodeValue(MandInfElement, ns, "DtOfSgntr")
                    ' Dates are kept as the raw XML text; nothing here checks their format.
                    newMandateInformation1.RevocationDate = GetXMLNodeValue(MandInfElement, ns, "RvctnDt")
                    newMandateInformation1.MandateId = GetXMLNodeValue(MandInfElement, ns, "MndtId")
                    newMandateInformation1.ContractReference = GetXMLNodeValue(MandInfElement, ns, "CntrctRfrnc")
                    newMandateInformation1.ReasonCode = GetXMLNodeValue(MandInfElement, ns, "Rsn/Cd")
                    newMandateInformation1.DebtorName = GetXMLNodeValue(MandInfElement, ns, "Dbtr/Nm")
                    newMandateInformation1.DebtorAccount = GetXMLNodeValue(MandInfElement, ns, "DbtrAcct/Id/IBAN")
                    newMandateInformation1.UltimateCreditorId = GetXMLNodeValue(MandInfElement, ns, "UltmtCdtr/Id/OrgId/Othr/Id")
                    newAlpha002.MandateInformation.Add(newMandateInformation1)
                Next
                ' The record is added even when it has no mandates, so an empty block still yields
                ' an entry.
                Me.Alpha002Collection.Add(newAlpha002)
            Next

        Next
    End Sub

    ''' <summary>
    ''' Any TargetFileType other than the two award recall types falls through the Select and
    ''' returns Nothing, so callers must handle a missing result.
    ''' </summary>
    Public Overrides Function SaveFile() As Byte()


        Dim outputFile As Byte() = Nothing
        Select Case TargetFileType
            Case FileType.AwardRecall

                outputFile = GetAwardRecall()

            Case FileType.AwardRecallIBAN
                outputFile = GetAwardRecallIBAN()


        End Select

        Return outputFile

    End Function

    ''' <summary>
    ''' Hands formatting to AwardRecallFile, giving it this file's name, target type and parsed
    ''' collection. It returns whatever bytes that object's SaveFile produces.
    ''' </summary>
    Private Function GetAwardRecall() As Byte()

        Dim currentDDUKFile As New AwardRecallFile

        currentDDUKFile.FileName = Me.FileName
        currentDDUKFile.TargetFileType = Me.TargetFileType
        currentDDUKFile.Alpha002Collection = Me.Alpha002Collection

        ' This rename happens only after the name was copied, so the output object keeps the
        ' original name while this instance reports the new one. ToUpper runs first so a
        ' lower-case extension still matches, e.g. "mandates.xml" becomes "MANDATES.RAB". Replace
        ' changes every ".XML" in the name, not only the last.
        Me.FileName = Me.FileName.ToUpper.Replace(".XML", ".RAB")

        Return currentDDUKFile.SaveFile()

    End Function

    ''' <summary>
    ''' Same steps as GetAwardRecall but with AwardRecallIBANFile as the writer; the extension is
    ''' again renamed to .RAB.
    ''' </summary>
    Private Function GetAwardRecallIBAN() As Byte()

        Dim currentDDUKFile As New AwardRecallIBANFile

        currentDDUKFile.FileName = Me.FileName
        currentDDUKFile.TargetFileType = Me.TargetFileType
        currentDDUKFile.Alpha002Collection = Me.Alpha002Collection

        Me.FileName = Me.FileName.ToUpper.Replace(".XML", ".RAB")

        Return currentDDUKFile.SaveFile()

    End Function

End Class

''' <summary>
''' One MndtInfrm block: its header and the mandates listed under it.
''' </summary>
Public Class Alpha002

    Private mGroupHeaderAlpha002 As GroupHeaderAlpha002
    Private mMandateInformation As List(Of MandateInformation)

    ''' <summary>
    ''' Both members start non-empty, so ProcessFile can add mandates directly. A block with no
    ''' GrpHdr still has a header object whose fields are Nothing.
    ''' </summary>
    Public Sub New()
        mGroupHeaderAlpha002 = New GroupHeaderAlpha002
        mMandateInformation = New List(Of MandateInformation)
    End Sub

    Property GroupHeaderAlpha002() As GroupHeaderAlpha002
        Get
            Return mGroupHeaderAlpha002
        End Get
        Set(ByVal value As GroupHeaderAlpha002)
            mGroupHeaderAlpha002 = value
        End Set
    End Property

    Property MandateInformation() As List(Of MandateInformation)
        Get
            Return mMandateInformation
        End Get
        Set(ByVal value As List(Of MandateInformation))
            mMandateInformation = value
        End Set
    End Property

End Class

''' <summary>
''' Header values of one block, each held as the text GetXMLNodeValue returned for its path.
''' </summary>
Public Class GroupHeaderAlpha002

    Private mMsgId As String
    Private mCreationDateTime As String
    Private mInitiatingPartyBIC As String
    Private mDebtorAgentBIC As String
    Private mTransactionCode As String
    Private mPaymentTypeServiceLevelInfoCode As String
    Private mPaymentTypeLocalInstrumentCode As String

    Public Property MsgId() As String
        Get
            Return mMsgId
        End Get
        Set(ByVal value As String)
            mMsgId = value
        End Set
    End Property

    Public Property CreationDateTime() As String
        Get
            Return mCreationDateTime
        End Get
        Set(ByVal value As String)
            mCreationDateTime = value
        End Set
    End Property

    Public Property InitiatingPartyBIC() As String
        Get
            Return mInitiatingPartyBIC
        End Get
        Set(ByVal value As String)
            mInitiatingPartyBIC = value
        End Set
    End Property

    Public Property DebtorAgentBIC() As String
        Get
            Return mDebtorAgentBIC
        End Get
        Set(ByVal value As String)
            mDebtorAgentBIC = value
        End Set
    End Property

    Public Property TransactionCode() As String
        Get
            Return mTransactionCode
        End Get
        Set(ByVal value As String)
            mTransactionCode = value
        End Set
    End Property

    Public Property PaymentTypeServiceLevelInfoCode() As String
        Get
            Return mPaymentTypeServiceLevelInfoCode
        End Get
        Set(ByVal value As String)
            mPaymentTypeServiceLevelInfoCode = value
        End Set
    End Property

    Public Property PaymentTypeLocalInstrumentCode() As String
        Get
            Return mPaymentTypeLocalInstrumentCode
        End Get
        Set(ByVal value As String)
            mPaymentTypeLocalInstrumentCode = value
        End Set
    End Property
End Class

''' <summary>
''' One MndtInf entry. All ten values are strings, including the two dates, and any conversion is
''' left to the code that reads them.
''' </summary>
Public Class MandateInformation

    Private mPaymentMethod As String
    Private mSequenceType As String
    Private mDateOfSignature As String
    Private mRevocationDate As String
    Private mMandateId As String
    Private mContractReference As String
    Private mReasonCode As String
    Private mDebtorName As String
    Private mDebtorAccount As String
    Private mUltimateCreditorId As String

    Public Property PaymentMethod() As String
        Get
            Return mPaymentMethod
        End Get
        Set(ByVal value As String)
            mPaymentMethod = value
        End Set
    End Property

    Public Property SequenceType() As String
        Get
            Return mSequenceType
        End Get
        Set(ByVal value As String)
            mSequenceType = value
        End Set
    End Property

    Public Property DateOfSignature() As String
        Get
            Return mDateOfSignature
        End Get
        Set(ByVal value As String)
            mDateOfSignature = value
        End Set
    End Property

    Public Property RevocationDate() As String
        Get
            Return mRevocationDate
        End Get
        Set(ByVal value As String)
            mRevocationDate = value
        End Set
    End Property

    Public Property MandateId() As String
        Get
            Return mMandateId
        End Get
        Set(ByVal value As String)
            mMandateId = value
        End Set
    End Property

    Public Property ContractReference() As String
        Get
            Return mContractReference
        End Get
        Set(ByVal value As String)
            mContractReference = value
        End Set
    End Property

    Public Property ReasonCode() As String
        Get
            Return mReasonCode
        End Get
        Set(ByVal value As String)
            mReasonCode = value
        End Set
    End Property

    Public Property DebtorName() As String
        Get
            Return mDebtorName
        End Get
        Set(ByVal value As String)
            mDebtorName = value
        End Set
    End Property

    Public Property DebtorAccount() As String
        Get
            Return mDebtorAccount
        End Get
        Set(ByVal value As String)
            mDebtorAccount = value
        End Set
    End Property

    Public Property UltimateCreditorId() As String
        Get
            Return mUltimateCreditorId
        End Get
        Set(ByVal value As String)
            mUltimateCreditorId = value
        End Set
    End Property
End Class
