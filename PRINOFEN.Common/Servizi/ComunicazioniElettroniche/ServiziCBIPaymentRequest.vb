Imports System.Xml.Serialization

Namespace Servizi.ComunicazioniElettroniche
''' <summary>
''' ServiziCBIPaymentRequest builds one CBIPaymentRequest document in memory and writes it to disk.
''' A caller runs AddHeader once. It then adds any number of issuer pairs with AddEmittente and
''' transfers with AddCreditTransfer, in any order, and ends with SaveToXml. SaveToXml joins the
''' collected lists to the header objects and serializes the Message graph. All the message classes
''' and enums that follow are nested in this class and take their XML names from attributes, so the
''' class is both the builder and the container of the types it fills.
''' </summary>
Public Class ServiziCBIPaymentRequest

    ''' <summary>
    ''' One instance builds one message. AddHeader replaces GrpHdr and PmtInf wholesale, while the
    ''' issuer and transfer lists only grow. Reusing an instance for a second file therefore carries
    ''' over every issuer and transfer added earlier.
    ''' </summary>
    Private Message As CBIPaymentRequest000401 = New CBIPaymentRequest000401()
    ''' <summary>
    ''' Issuers are held here until SaveToXml moves them into GrpHdr.InitgPty.Id, so they survive a
    ''' repeated AddHeader in the same way transfers do.
    ''' </summary>
    Private Emittenti As New List(Of CBIGenericIdentification1)
    ''' <summary>
    ''' Transfers are kept outside PmtInf, so calling AddHeader again, which replaces PmtInf, does
    ''' not drop transfers already added. SaveToXml joins the two.
    ''' </summary>
    Private Bonifici As IList(Of CBICreditTransferTransactionInformation) = New List(Of CBICreditTransferTransactionInformation)

    ''' <summary>
    ''' Builds GrpHdr and PmtInf from scratch on each call. PmtMtd must be TRF, CHK or TRA, Cd must
    ''' be SEPA, and ChrgBr must be SLEV; anything else throws ApplicationException. Identifiers,
    ''' names, dates, IBAN and amounts are passed through unchecked. Empty strings become empty
    ''' elements, and Nothing strings are left out.
    ''' </summary>
    Sub AddHeader(MsgId As String, CreDtTm As Date, NbOfTxs As String, CtrlSum As Decimal, Nm As String, PmtInfId As String, PmtMtd As String, BtchBookg As Boolean,
                  Cd As String, ReqdExctnDt As Date, PmtInf_Nm As String, Ctry As String, AdrLine1 As String, AdrLine2 As String, PmtInf_Id As String, PmtInf_Issr As String, IBAN As String, BIC As String, MmbId As String, ChrgBr As String)

        ' The header object is replaced, not updated. Anything set on a previous GrpHdr, such as
        ' the InitgPty.Id built by an earlier save, is discarded until the next SaveToXml rebuilds
        ' it.
        Message.GrpHdr = New CBIGroupHeader
        ' XmlSerializer writes the GrpHdr children in the declaration order of the CBIGroupHeader
        ' properties: MsgId, CreDtTm, NbOfTxs, CtrlSum, InitgPty and then FwdgAgt. The order of
        ' the assignments below does not matter. Reordering these lines changes nothing in the
        ' file, while reordering the properties of CBIGroupHeader would change the element order.
        With Message.GrpHdr
            ' MsgId is stored as given and compared with nothing. This class has no uniqueness
            ' check, so two files saved with the same MsgId are not detected here.
            .MsgId = MsgId
            ' CreDtTm carries no DataType, so it is written as a full xs:dateTime. The
            ' DateTimeKind decides the suffix: Utc values end in Z, Local values carry the offset
            ' of the machine that saves, and Unspecified values carry no offset.
            .CreDtTm = CreDtTm
            ' NbOfTxs and CtrlSum are written exactly as passed. This class never counts or sums
            ' the transfers added through AddCreditTransfer, so any agreement between these two
            ' values and the transfers rests with the caller. For example, two transfers of 100.00
            ' and 25.50 pair with NbOfTxs "2" and CtrlSum 125.50.
            .NbOfTxs = NbOfTxs
            ' CtrlSum is a Decimal and is written with its scale intact. 125.5D is written as
            ' "125.5" and 125.50D as "125.50". No rounding to two places happens anywhere in this
            ' class. Having no Specified companion, it is always written, as "0" when zero.
            .CtrlSum = CtrlSum
            ' SaveToXml assigns InitgPty.Id without creating InitgPty itself, so it depends on
            ' this new object. Without this line the save would throw NullReferenceException even
            ' though GrpHdr exists. Inside InitgPty the Nm element comes before the Id element,
            ' following the property order of CBIPartyIdentification1.
            .InitgPty = New CBIPartyIdentification1
            ' InitgPty.Id is left Nothing here on purpose of ordering: SaveToXml fills it from the
            ' issuer list.
            .InitgPty.Nm = Nm
        End With

        ' The new PmtInf starts with CdtTrfTxInf as Nothing. Transfers are attached only by
        ' SaveToXml.
        Message.PmtInf = New CBIPaymentInstructionInformation
        ' PmtInf children are written in the property order of CBIPaymentInstructionInformation:
        ' PmtInfId, PmtMtd, BtchBookg, PmtTpInf, ReqdExctnDt, Dbtr, DbtrAcct, DbtrAgt, UltmtDbtr,
        ' ChrgBr, ChrgsAcct, CdtTrfTxInf. UltmtDbtr and ChrgsAcct are not assigned anywhere in
        ' this class, so they stay Nothing and are omitted.
        With Message.PmtInf
            ' PmtInfId is independent of MsgId and of the PmtInf_Id parameter, which ends up
            ' inside Dbtr/Id rather than here. This method does not link or compare the three
            ' values.
            .PmtInfId = PmtInfId
            ' Each accepted string maps to the PaymentMethod3Code member of the same name. The
            ' enum has exactly these three members.
            Select Case PmtMtd
                ' Select Case compares strings under the Option Compare setting in force for the
                ' file or project. Under the default Binary setting the match is exact, so "trf",
                ' or "TRF" with a trailing blank, matches no Case and falls to Case Else.
                Case "TRF"
                    .PmtMtd = PaymentMethod3Code.TRF
                Case "CHK"
                    .PmtMtd = PaymentMethod3Code.CHK
                Case "TRA"
                    .PmtMtd = PaymentMethod3Code.TRA
                ' In Visual Basic, concatenating Nothing with & yields an empty string. The
                ' exception text for a Nothing argument therefore has nothing between the quotes,
                ' exactly like the text for an empty string, and the two cases cannot be told
                ' apart from the message.
                Case Else
                    ' This branch is also taken when PmtMtd is Nothing. By this point GrpHdr and a
                    ' new, half-filled PmtInf have already replaced the previous ones, so the
                    ' throw leaves the message altered. A caller that catches it has to call
                    ' AddHeader again before saving. The same holds for the throws on Cd and
                    ' ChrgBr further down, which leave even more of PmtInf built.
                    Throw New ApplicationException("Parametro 'PmtMtd', valore '" & PmtMtd & "' non supportato")
            End Select
            ' The Boolean is copied as is. XmlSerializer writes it as the lowercase text true or
            ' false.
            .BtchBookg = BtchBookg
            ' XmlSerializer writes an optional value-type member only when its companion
            ' XxxSpecified property is True. Without this line BtchBookg would be left out of the
            ' file whatever its value, including False.
            .BtchBookgSpecified = True

            ' InstrPrty and LclInstrm of CBIPaymentTypeInformation1 stay unset. Because
            ' InstrPrtySpecified stays False, InstrPrty is not written.
            .PmtTpInf = New CBIPaymentTypeInformation1
            ' Until the matching End With, a leading dot resolves against PmtTpInf, not PmtInf. So
            ' .SvcLvl below belongs to the payment type object just created.
            With .PmtTpInf
                ' SvcLvl has to be created before the Select Case assigns SvcLvl.Cd. A new
                ' CBIPaymentTypeInformation1 holds Nothing in SvcLvl, and the assignment would
                ' otherwise throw NullReferenceException.
                .SvcLvl = New CBIServiceLevel1
                ' This Cd is the service level of the whole instruction. It has nothing to do with
                ' the Cd parameter of AddCreditTransfer, which goes into each transfer's CtgyPurp
                ' as free text without any check.
                Select Case Cd
                    Case "SEPA"
                        ' Only SEPA is accepted, although CBIServiceLevel1Code also declares URGP,
                        ' FAST, PGPA and PGSP. Accepting one of those means adding a Case here.
                        .SvcLvl.Cd = CBIServiceLevel1Code.SEPA
                    ' When this branch throws, PmtTpInf already holds an SvcLvl whose Cd still has
                    ' the enum default SEPA, the first member of CBIServiceLevel1Code. The
                    ' half-built PmtInf left behind therefore already shows SEPA, even though the
                    ' argument was rejected.
                    Case Else
                        Throw New ApplicationException("Parametro 'Cd', valore '" & Cd & "' non supportato")
                End Select
            End With
            ' Setting ItemElementName to Dt selects the mapping with DataType "date" on
            ' DateAndDateTime2Choice.Item. Only the calendar part of ReqdExctnDt is written, and
            ' any time of day is dropped. Choosing DtTm would instead write a full timestamp in a
            ' DtTm element.
            .ReqdExctnDt = New DateAndDateTime2Choice With {
                .ItemElementName = ItemChoiceType.Dt,
                .Item = ReqdExctnDt
            }
            ' Dbtr takes its name from PmtInf_Nm, separately from Nm used for InitgPty above, so
            ' the two names may differ.
            .Dbtr = New CBIPartyIdentification4
            ' Dbtr is written with Nm, PstlAdr and Id, in that order. CtryOfRes of
            ' CBIPartyIdentification4 is never set here, so no CtryOfRes element appears for Dbtr.
            With .Dbtr
                ' A Nothing PmtInf_Nm drops only the Nm child. The Dbtr element itself is still
                ' written, because its PstlAdr and Id are always created below.
                .Nm = PmtInf_Nm
                ' Ctry is written as passed. Nothing leaves the Ctry element out, and an empty
                ' string writes it empty.
                .PstlAdr = New CBIPostalAddress24
                ' Only Ctry and AdrLine are filled. AdrTp and the structured members of
                ' CBIPostalAddress24, such as StrtNm, BldgNb, PstCd and TwnNm, stay Nothing and
                ' are not written. The address is therefore carried as a country plus free lines.
                With .PstlAdr
                    .Ctry = Ctry
                    ' The list gathers at most two lines, one for each address parameter. An
                    ' address built by this method never has more than two AdrLine elements.
                    Dim aList As New List(Of String)
                    ' In Visual Basic string comparison both Nothing and "" compare equal to "",
                    ' so either one skips the line. A line made only of blanks is not empty and is
                    ' kept. If only AdrLine2 is given, it becomes the first AdrLine element. When
                    ' both are skipped the array is empty and no AdrLine element is written.
                    If AdrLine1 <> "" Then aList.Add(AdrLine1)
                    If AdrLine2 <> "" Then aList.Add(AdrLine2)
                    ' AdrLine always receives an array here, never Nothing. An empty array and
                    ' Nothing serialize the same way, as no AdrLine element at all, so the
                    ' difference does not show in the file.
                    .AdrLine = aList.ToArray
                End With
                ' The Dbtr identification is always built as OrgId holding one Othr with a single
                ' Id and Issr. AnyBIC and LEI of CBIOrganisationIdentification3 stay Nothing and
                ' are not written.
                .Id = New CBIIdType2
                ' Each level of the identification is created before it is entered: CBIIdType2,
                ' then CBIOrganisationIdentification3, then CBIGenericIdentification1. Removing
                ' any of these New lines would make the next With block throw
                ' NullReferenceException on a Nothing reference.
                With .Id
                    .OrgId = New CBIOrganisationIdentification3
                    With .OrgId
                        .Othr = New CBIGenericIdentification1
                        With .Othr
                            ' PmtInf_Id and PmtInf_Issr land in Dbtr/Id/OrgId/Othr and are written
                            ' as Id then Issr. They are separate from PmtInfId and from the pairs
                            ' added with AddEmittente, which go into GrpHdr instead.
                            .Id = PmtInf_Id
                            .Issr = PmtInf_Issr
                        End With
                    End With
                End With
            End With
            ' The Tp member of CBICashAccount2 stays Nothing, so DbtrAcct carries only the IBAN.
            .DbtrAcct = New CBICashAccount2
            ' DbtrAcct.Id has to exist before the IBAN assignment that follows, because a new
            ' CBICashAccount2 starts with Id set to Nothing.
            .DbtrAcct.Id = New CBIAccountIdentification1
            ' The IBAN is not checked for format or length. Nothing leaves Id as an empty element.
            .DbtrAcct.Id.IBAN = IBAN
            ' DbtrAgt always appears in the output, even when BIC is blank and MmbId is Nothing.
            ' The reason is that FinInstnId and ClrSysMmbId are both created unconditionally
            ' below.
            .DbtrAgt = New CBIBranchAndFinancialInstitutionIdentification2
            With .DbtrAgt
                .FinInstnId = New CBIFinancialInstitutionIdentification3
                With .FinInstnId
                    ' This check uses IsNullOrWhiteSpace, unlike the address lines above. A blank
                    ' BIC leaves BICFI as Nothing, so the element is omitted instead of being
                    ' written empty.
                    If Not String.IsNullOrWhiteSpace(BIC) Then
                        ' A BIC that passes the blank test is stored exactly as given. Nothing is
                        ' trimmed, so a value with leading or trailing spaces is written with
                        ' those spaces.
                        .BICFI = BIC
                    End If
                    ' ClrSysMmbId is created whatever MmbId holds. If MmbId is Nothing, only the
                    ' inner MmbId is omitted, so the file still gets an empty ClrSysMmbId element.
                    .ClrSysMmbId = New CBIClearingSystemMemberIdentification1
                    ' Within FinInstnId the children are written as BICFI, ClrSysMmbId and LEI,
                    ' following the property order of CBIFinancialInstitutionIdentification3. LEI
                    ' is never set here and is omitted.
                    .ClrSysMmbId.MmbId = MmbId
                End With
            End With
            ' ChrgBr is the last argument checked. A wrong value is reported only after every
            ' other part of PmtInf has already been built onto the new object.
            Select Case ChrgBr
                Case "SLEV"
                    ' CBIChargeBearerTypeCode has SLEV as its only member, so this is the only
                    ' value the element can ever carry.
                    .ChrgBr = CBIChargeBearerTypeCode.SLEV
                ' Any value other than the exact string SLEV lands in this branch, including
                ' Nothing and, under binary comparison, "slev".
                Case Else
                    Throw New ApplicationException("Parametro 'ChrgBr', valore '" & ChrgBr & "' non supportato")
            End Select
            ' ChrgBr follows the same rule as BtchBookg: it is an enum with a Specified companion,
            ' so without this flag the ChrgBr element would be omitted. PmtMtd has no such
            ' companion and is always written.
            .ChrgBrSpecified = True
        End With

    End Sub

    ''' <summary>
    ''' Collects one Id and Issr pair for the InitgPty identification. Nothing is written until
    ''' SaveToXml, and there each pair becomes one Othr item in call order. Duplicates are kept.
    ''' </summary>
    Sub AddEmittente(id As String, Issr As String)
        ' No argument is checked. A Nothing id drops the Id child of this Othr entry and a Nothing
        ' Issr drops its Issr child, but the Othr entry itself is still written inside the OrgId
        ' wrapper.
        Dim item As New CBIGenericIdentification1
        item.Id = id
        item.Issr = Issr
        ' This class only ever adds to Emittenti and offers no way to remove or clear entries.
        ' Each pair stays for the lifetime of the instance and is written by every later
        ' SaveToXml.
        Emittenti.Add(item)
    End Sub

    ''' <summary>
    ''' Builds one transfer and queues it for SaveToXml; nothing is written yet. No argument is
    ''' validated. Empty strings become empty elements, and Nothing strings are omitted.
    ''' </summary>
    Sub AddCreditTransfer(InstrId As String, EndToEndId As String, Cd As String, Ccy As String, Value As Decimal, Nm As String, Ctry As String,
                          AdrLine1 As String, AdrLine2 As String, Id As String, Issr As String, IBAN As String, Ustrd As String())
        ' Each call builds a complete new object graph for the transfer. No object is shared
        ' between two transfers, except the Ustrd array when a caller passes the same array
        ' instance to several calls.
        Dim bonifico As New CBICreditTransferTransactionInformation
        With bonifico
            ' UETR of PaymentIdentification1 is not set and so never appears. InstrId and
            ' EndToEndId are written as given, and repeats across transfers are not detected.
            .PmtId = New PaymentIdentification1
            ' Within PmtId the elements follow the property order of PaymentIdentification1:
            ' InstrId, EndToEndId, then UETR, which stays Nothing.
            With .PmtId
                .InstrId = InstrId
                .EndToEndId = EndToEndId
            End With
            ' SvcLvl and LclInstrm stay Nothing, so each transfer's PmtTpInf holds only CtgyPurp.
            ' If Cd is Nothing, CtgyPurp is still written, but as an empty element.
            .PmtTpInf = New CBIPaymentTypeInformation2
            ' CtgyPurp has to be created before its Item is assigned, because a new
            ' CBIPaymentTypeInformation2 holds Nothing in all three of its members.
            .PmtTpInf.CtgyPurp = New CategoryPurpose1Choice
            ' Only Item is set here. ItemElementName keeps its default, ItemChoiceType2.Cd, the
            ' first member of that enum, so the value is written inside a Cd element. Writing it
            ' as Prtry would also require setting ItemElementName to ItemChoiceType2.Prtry.
            .PmtTpInf.CtgyPurp.Item = Cd
            ' Amt is a wrapper whose only member is InstdAmt, so each transfer's amount is written
            ' as an Amt element containing one InstdAmt element.
            .Amt = New CBIAmountType1
            .Amt.InstdAmt = New ActiveOrHistoricCurrencyAndAmount
            With .Amt.InstdAmt
                ' The currency is set per transfer. Nothing here requires the transfers of one
                ' file to share a currency. CtrlSum in AddHeader is a plain number supplied by the
                ' caller, not a total that takes differing Ccy values into account.
                .Ccy = Ccy
                ' Value is written as the element text and Ccy as an attribute of InstdAmt. The
                ' decimal keeps its scale and is not rounded, so 10.5D is written "10.5". Zero and
                ' negative amounts are written as given.
                .Value = Value
            End With
            ' Cdtr is written with Nm, PstlAdr and Id, in that order. CtryOfRes of
            ' CBIPartyIdentification3 is not assigned and is omitted.
            .Cdtr = New CBIPartyIdentification3
            With .Cdtr
                .Nm = Nm
                ' Address lines follow the same rule as in AddHeader. Nothing and "" are skipped,
                ' blanks are kept, and the remaining lines keep their order.
                .PstlAdr = New CBIPostalAddress24
                With .PstlAdr
                    .Ctry = Ctry
                    ' A fresh list for each transfer keeps the address lines of one Cdtr from
                    ' reaching another, and at most two AdrLine elements can result.
                    Dim aList As New List(Of String)
                    If AdrLine1 <> "" Then aList.Add(AdrLine1)
                    If AdrLine2 <> "" Then aList.Add(AdrLine2)
                    .AdrLine = aList.ToArray
                End With
                ' The Cdtr Id is built on the choice type CBIParty1Choice. The Dbtr Id in
                ' AddHeader is a CBIIdType2 that holds OrgId directly. The two sides therefore
                ' have different shapes: PrvtId here and OrgId on the Dbtr side.
                .Id = New CBIParty1Choice
                With .Id
                    ' Because the item is a CBIPersonIdentification1, the serializer picks the
                    ' element name PrvtId from the XmlElement mapping on CBIParty1Choice.Item.
                    ' Storing a CBIOrganisationIdentification2 instead would produce OrgId.
                    .Item = New CBIPersonIdentification1
                    ' The CType is needed because Item is typed Object. The With block then
                    ' reaches Othr on the instance just stored, not on a copy.
                    With CType(.Item, CBIPersonIdentification1)
                        ' Othr has to be created before its members are set, because a new
                        ' CBIPersonIdentification1 starts with Othr as Nothing.
                        .Othr = New CBIGenericIdentification1
                        With .Othr
                            ' Inside this With block, .Id names the Othr member and the bare Id
                            ' names the method parameter. Only the leading dot keeps them apart:
                            ' without it, the line would assign the parameter to itself and leave
                            ' Othr.Id unset.
                            .Id = Id
                            .Issr = Issr
                        End With
                    End With
                End With

            End With

            ' Only the IBAN identifies the Cdtr account. CdtrAgt stays Nothing, so no BIC for the
            ' Cdtr side is written.
            .CdtrAcct = New CBICashAccount3
            ' CdtrAcct.Id has to exist before the IBAN assignment that follows, because a new
            ' CBICashAccount3 starts with Id as Nothing.
            .CdtrAcct.Id = New CBIAccountIdentification1
            ' The Cdtr IBAN gets no check either. A Nothing value leaves CdtrAcct/Id empty, while
            ' CdtrAcct itself is still written.
            .CdtrAcct.Id.IBAN = IBAN
            ' RmtInf is always created, so every transfer carries an RmtInf element. That element
            ' is empty when Ustrd is Nothing or an empty array.
            .RmtInf = New RemittanceInformation16
            ' The array is stored as passed, not copied, so changes the caller makes to it before
            ' SaveToXml still show in the file. Each entry becomes its own Ustrd element, and
            ' Nothing writes none.
            .RmtInf.Ustrd = Ustrd
        End With
        ' This class only ever appends. Adding the same InstrId or EndToEndId twice produces two
        ' separate CdtTrfTxInf entries.
        Bonifici.Add(bonifico)
    End Sub

    ''' <summary>
    ''' Serializes the whole message to fullFileName. StreamWriter(path) creates the file or
    ''' truncates an existing one and writes UTF-8. A failure during Serialize leaves behind a
    ''' partial file, already cut to the new content.
    ''' </summary>
    Sub SaveToXml(fullFileName As String)
        ' SaveToXml depends on AddHeader having run first. GrpHdr and InitgPty are created only
        ' there, so saving before AddHeader throws NullReferenceException on this line, before any
        ' file is opened. The Id is rebuilt on every call, so a second save writes the issuers and
        ' transfers as they stand at that moment.
        Message.GrpHdr.InitgPty.Id = New CBIIdType1
        ' The issuer list is copied into a fresh array here, so AddEmittente calls made after a
        ' save reach the file only on the next save. With no issuers the array is empty. Because
        ' OrgId is mapped with XmlArrayItem, an empty array still writes an empty OrgId wrapper
        ' inside Id instead of leaving it out.
        Message.GrpHdr.InitgPty.Id.OrgId = Emittenti.ToArray
        ' Transfers are attached at save time, not when the header is built, so AddHeader and
        ' AddCreditTransfer may be called in either order. The order of AddCreditTransfer calls is
        ' the order of CdtTrfTxInf elements in the file. An empty list writes no CdtTrfTxInf
        ' element at all.
        Message.PmtInf.CdtTrfTxInf = Bonifici.ToArray
        'SERIALIZZAZIONE
        Using writer As New System.IO.StreamWriter(fullFileName)
            ' The serializer is built from the runtime type, CBIPaymentRequest000401. Its XmlRoot
            ' gives the root element CBIPaymentRequest in the namespace declared there.
            Dim oSerializer As New XmlSerializer(Message.GetType)
            ' No XmlSerializerNamespaces argument is passed, so the serializer adds its usual xsi
            ' and xsd namespace declarations to the root element. Serialize walks the graph depth
            ' first in property order. It throws InvalidOperationException partway through if an
            ' enum field holds a number that matches no member, or if an Object choice holds a
            ' type it does not map.
            oSerializer.Serialize(writer, Message)
            ' Close flushes the buffered text and releases the file, and End Using then disposes a
            ' writer that is already closed. If Serialize throws, this line is skipped and End
            ' Using still closes the file.
            writer.Close()
        End Using
    End Sub

''' <summary>
''' Root of the document. Like every type below, it is nested inside ServiziCBIPaymentRequest, but
''' XmlRoot and XmlType fix the XML names and namespace. Neither the nesting nor the .NET class
''' names show up in the file. Renaming a property does change the element name, since no explicit
''' name is given for most members.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01", TypeName:="CBIPaymentRequest.00.04.01"),
     System.Xml.Serialization.XmlRootAttribute("CBIPaymentRequest", [Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01", IsNullable:=False)>
    Public Class CBIPaymentRequest000401

        ''' <summary>
        ''' grpHdrField starts as Nothing, and within this class only AddHeader assigns it. The
        ''' serializer would simply omit a Nothing GrpHdr, but SaveToXml reaches into GrpHdr before
        ''' serializing and fails first.
        ''' </summary>
        Private grpHdrField As CBIGroupHeader

        ''' <summary>
        ''' pmtInfField also starts as Nothing. Each AddHeader call replaces it wholesale.
        ''' </summary>
        Private pmtInfField As CBIPaymentInstructionInformation

        ''' <summary>
        ''' GrpHdr is declared before PmtInf, which is why the GrpHdr element comes before PmtInf
        ''' under the root.
        ''' </summary>
        Public Property GrpHdr() As CBIGroupHeader
            Get
                Return Me.grpHdrField
            End Get
            Set
                Me.grpHdrField = value
            End Set
        End Property

        ''' <summary>
        ''' PmtInf is a single object, not an array, so a file built through this type carries at
        ''' most one PmtInf element.
        ''' </summary>
        Public Property PmtInf() As CBIPaymentInstructionInformation
            Get
                Return Me.pmtInfField
            End Get
            Set
                Me.pmtInfField = value
            End Set
        End Property
    End Class

''' <summary>
''' CreDtTm and CtrlSum are value types without a Specified companion, so they are always written,
''' as DateTime.MinValue and 0 when never set. FwdgAgt is never set by ServiziCBIPaymentRequest and
''' stays out of the file while Nothing.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIGroupHeader

        ''' <summary>
        ''' msgIdField has no length or pattern rule in this class. Whatever string AddHeader
        ''' receives is kept.
        ''' </summary>
        Private msgIdField As String

        Private creDtTmField As Date

        ''' <summary>
        ''' NbOfTxs is typed String, so no numeric formatting applies. "2" is written as 2, "02"
        ''' keeps its leading zero, and a non-numeric value is accepted as well.
        ''' </summary>
        Private nbOfTxsField As String

        ''' <summary>
        ''' ctrlSumField is a Decimal, so the amount keeps its exact decimal digits with no binary
        ''' rounding. For example, 0.1D plus 0.2D gives exactly 0.3D before it ever reaches this
        ''' field.
        ''' </summary>
        Private ctrlSumField As Decimal

        Private initgPtyField As CBIPartyIdentification1

        Private fwdgAgtField As CBIBranchAndFinancialInstitutionIdentification1

        Public Property MsgId() As String
            Get
                Return Me.msgIdField
            End Get
            Set
                Me.msgIdField = value
            End Set
        End Property

        ''' <summary>
        ''' A dateTime keeps fractional seconds, so any fraction in the value is carried into the
        ''' text. A caller who wants whole seconds has to truncate the Date before passing it to
        ''' AddHeader.
        ''' </summary>
        Public Property CreDtTm() As Date
            Get
                Return Me.creDtTmField
            End Get
            Set
                Me.creDtTmField = value
            End Set
        End Property

        Public Property NbOfTxs() As String
            Get
                Return Me.nbOfTxsField
            End Get
            Set
                Me.nbOfTxsField = value
            End Set
        End Property

        ''' <summary>
        ''' CtrlSum is always emitted, and this type gives no way to leave it out. A caller that has
        ''' no sum still gets a CtrlSum element, written as 0.
        ''' </summary>
        Public Property CtrlSum() As Decimal
            Get
                Return Me.ctrlSumField
            End Get
            Set
                Me.ctrlSumField = value
            End Set
        End Property

        ''' <summary>
        ''' InitgPty is the single party of the header. Its Nm is set by AddHeader and its Id is
        ''' rebuilt by SaveToXml on each save.
        ''' </summary>
        Public Property InitgPty() As CBIPartyIdentification1
            Get
                Return Me.initgPtyField
            End Get
            Set
                Me.initgPtyField = value
            End Set
        End Property

        ''' <summary>
        ''' FwdgAgt uses CBIBranchAndFinancialInstitutionIdentification1, whose FinInstnId holds
        ''' only a ClrSysMmbId. Even when set, it could carry no BICFI.
        ''' </summary>
        Public Property FwdgAgt() As CBIBranchAndFinancialInstitutionIdentification1
            Get
                Return Me.fwdgAgtField
            End Get
            Set
                Me.fwdgAgtField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIPartyIdentification1 is the header party, written as Nm followed by Id. Its Id is a
''' CBIIdType1 whose OrgId is a wrapped array of Othr entries, unlike the single Othr object used in
''' the Dbtr and Cdtr identifications.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIPartyIdentification1

        Private nmField As String

        ''' <summary>
        ''' idField is Nothing after AddHeader. SaveToXml fills it with a fresh CBIIdType1 just
        ''' before serializing.
        ''' </summary>
        Private idField As CBIIdType1

        ''' <summary>
        ''' Nm is written before Id because it is declared first. A Nothing Nm leaves InitgPty
        ''' holding only the Id built at save time.
        ''' </summary>
        Public Property Nm() As String
            Get
                Return Me.nmField
            End Get
            Set
                Me.nmField = value
            End Set
        End Property

        Public Property Id() As CBIIdType1
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
    End Class

''' <summary>
''' OrgId uses XmlArrayItem, which writes a wrapper OrgId element holding one Othr per entry.
''' XmlElement arrays elsewhere in this file instead repeat the element with no wrapper. A Nothing
''' array omits the wrapper, while an empty one still writes it. Entries that are Nothing are
''' skipped, because IsNullable is False.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIIdType1

        ''' <summary>
        ''' SaveToXml gives orgIdField a new array on each save, copied from the Emittenti list.
        ''' With two pairs added, the output holds one OrgId element with two Othr children, each
        ''' written as Id then Issr.
        ''' </summary>
        Private orgIdField() As CBIGenericIdentification1

        <System.Xml.Serialization.XmlArrayItemAttribute("Othr", IsNullable:=False)>
        Public Property OrgId() As CBIGenericIdentification1()
            Get
                Return Me.orgIdField
            End Get
            Set
                Me.orgIdField = value
            End Set
        End Property
    End Class

''' <summary>
''' The same type serves as the issuer entries in CBIIdType1 and as the Othr of the Dbtr and Cdtr
''' identifications. A change here alters all of those places.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIGenericIdentification1

        Private idField As String

        Private issrField As String

        ''' <summary>
        ''' Id comes before Issr in the output because it is declared first. This type checks
        ''' neither string for length or content.
        ''' </summary>
        Public Property Id() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property

        ''' <summary>
        ''' Issr is optional text. When it is Nothing, the Othr entry carries only its Id.
        ''' </summary>
        Public Property Issr() As String
            Get
                Return Me.issrField
            End Get
            Set
                Me.issrField = value
            End Set
        End Property
    End Class

''' <summary>
''' Cd and Prtry are both String, so the value's type cannot choose the element. XmlChoiceIdentifier
''' makes ItemElementName decide, and its default, Cd, applies when it is never set. The same
''' pattern holds for every String choice class below that pairs Item with an ItemChoiceTypeN.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class GarnishmentType1Choice

        ''' <summary>
        ''' itemField holds the text for either Cd or Prtry. The element name comes from
        ''' ItemElementName, not from the text.
        ''' </summary>
        Private itemField As String

        ''' <summary>
        ''' itemElementNameField defaults to ItemChoiceType9.Cd, the first member, so a new instance
        ''' writes its value as Cd.
        ''' </summary>
        Private itemElementNameField As ItemChoiceType9

        ''' <summary>
        ''' When Item is Nothing, no Cd or Prtry element is written, whatever ItemElementName holds,
        ''' and the parent choice element ends up empty.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),
         System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),
         System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>
        Public Property Item() As String
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps the selector out of the output. It only tells the serializer which name
        ''' to use for Item.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ItemElementName() As ItemChoiceType9
            Get
                Return Me.itemElementNameField
            End Get
            Set
                Me.itemElementNameField = value
            End Set
        End Property
    End Class

''' <summary>
''' GarnishmentType1 pairs the Cd or Prtry choice held in CdOrPrtry with a separate Issr string. The
''' class does not tie the issuer to either branch of the choice.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class GarnishmentType1

        Private cdOrPrtryField As GarnishmentType1Choice

        Private issrField As String

        ''' <summary>
        ''' CdOrPrtry is written first and Issr second, following declaration order. Either one is
        ''' omitted while Nothing.
        ''' </summary>
        Public Property CdOrPrtry() As GarnishmentType1Choice
            Get
                Return Me.cdOrPrtryField
            End Get
            Set
                Me.cdOrPrtryField = value
            End Set
        End Property

        Public Property Issr() As String
            Get
                Return Me.issrField
            End Get
            Set
                Me.issrField = value
            End Set
        End Property
    End Class

''' <summary>
''' Dt and both Boolean indicators are written only when their Specified flags are True. A False
''' indicator therefore reaches the file only if its flag is set.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class Garnishment3

        ''' <summary>
        ''' tpField is a reference and is written only when not Nothing, unlike the Date and Boolean
        ''' members below, which each depend on a flag.
        ''' </summary>
        Private tpField As GarnishmentType1

        Private grnsheeField As PartyIdentification135

        Private grnshmtAdmstrField As PartyIdentification135

        Private refNbField As String

        ''' <summary>
        ''' dtField and its flag work as a pair. Assigning Dt alone leaves dtFieldSpecified False,
        ''' and the date stays out of the file.
        ''' </summary>
        Private dtField As Date

        Private dtFieldSpecified As Boolean

        Private rmtdAmtField As ActiveOrHistoricCurrencyAndAmount

        Private fmlyMdclInsrncIndField As Boolean

        ''' <summary>
        ''' Setting this flag without assigning FmlyMdclInsrncInd writes false, the default Boolean
        ''' value, not an absent element.
        ''' </summary>
        Private fmlyMdclInsrncIndFieldSpecified As Boolean

        Private mplyeeTermntnIndField As Boolean

        Private mplyeeTermntnIndFieldSpecified As Boolean

        Public Property Tp() As GarnishmentType1
            Get
                Return Me.tpField
            End Get
            Set
                Me.tpField = value
            End Set
        End Property

        Public Property Grnshee() As PartyIdentification135
            Get
                Return Me.grnsheeField
            End Get
            Set
                Me.grnsheeField = value
            End Set
        End Property

        Public Property GrnshmtAdmstr() As PartyIdentification135
            Get
                Return Me.grnshmtAdmstrField
            End Get
            Set
                Me.grnshmtAdmstrField = value
            End Set
        End Property

        Public Property RefNb() As String
            Get
                Return Me.refNbField
            End Get
            Set
                Me.refNbField = value
            End Set
        End Property

        ''' <summary>
        ''' DataType "date" drops the time of day from Dt.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>
        Public Property Dt() As Date
            Get
                Return Me.dtField
            End Get
            Set
                Me.dtField = value
            End Set
        End Property

        ''' <summary>
        ''' The serializer finds this flag by name alone: the member name plus Specified. Renaming
        ''' DtSpecified without Dt would leave Dt with no companion, and Dt would then always be
        ''' written.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property DtSpecified() As Boolean
            Get
                Return Me.dtFieldSpecified
            End Get
            Set
                Me.dtFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' RmtdAmt is a reference with no flag. It is written whenever it is not Nothing, with the
        ''' Ccy attribute and Value text rules of ActiveOrHistoricCurrencyAndAmount.
        ''' </summary>
        Public Property RmtdAmt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.rmtdAmtField
            End Get
            Set
                Me.rmtdAmtField = value
            End Set
        End Property

        Public Property FmlyMdclInsrncInd() As Boolean
            Get
                Return Me.fmlyMdclInsrncIndField
            End Get
            Set
                Me.fmlyMdclInsrncIndField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property FmlyMdclInsrncIndSpecified() As Boolean
            Get
                Return Me.fmlyMdclInsrncIndFieldSpecified
            End Get
            Set
                Me.fmlyMdclInsrncIndFieldSpecified = value
            End Set
        End Property

        Public Property MplyeeTermntnInd() As Boolean
            Get
                Return Me.mplyeeTermntnIndField
            End Get
            Set
                Me.mplyeeTermntnIndField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property MplyeeTermntnIndSpecified() As Boolean
            Get
                Return Me.mplyeeTermntnIndFieldSpecified
            End Get
            Set
                Me.mplyeeTermntnIndFieldSpecified = value
            End Set
        End Property
    End Class

''' <summary>
''' Every member is a reference type, so each one left Nothing is omitted from the output.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class PartyIdentification135

        Private nmField As String

        Private pstlAdrField As PostalAddress24

        Private idField As Party38Choice

        Private ctryOfResField As String

        Private ctctDtlsField As Contact4

        ''' <summary>
        ''' The elements are written in the order Nm, PstlAdr, Id, CtryOfRes, CtctDtls, each only
        ''' when set. In this file the type fills Grnshee and GrnshmtAdmstr of Garnishment3 and
        ''' Invcr and Invcee of StructuredRemittanceInformation16.
        ''' </summary>
        Public Property Nm() As String
            Get
                Return Me.nmField
            End Get
            Set
                Me.nmField = value
            End Set
        End Property

        Public Property PstlAdr() As PostalAddress24
            Get
                Return Me.pstlAdrField
            End Get
            Set
                Me.pstlAdrField = value
            End Set
        End Property

        ''' <summary>
        ''' Id is a Party38Choice, so the identification below it is written as OrgId or PrvtId
        ''' depending on the runtime type stored in its Item.
        ''' </summary>
        Public Property Id() As Party38Choice
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property

        Public Property CtryOfRes() As String
            Get
                Return Me.ctryOfResField
            End Get
            Set
                Me.ctryOfResField = value
            End Set
        End Property

        Public Property CtctDtls() As Contact4
            Get
                Return Me.ctctDtlsField
            End Get
            Set
                Me.ctctDtlsField = value
            End Set
        End Property
    End Class

''' <summary>
''' Same members as CBIPostalAddress24, which is the type AddHeader and AddCreditTransfer use. This
''' one belongs to PartyIdentification135.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class PostalAddress24

        ''' <summary>
        ''' adrTpField stays Nothing unless set, and then no AdrTp element appears. Once set, its
        ''' Item decides between Cd and Prtry.
        ''' </summary>
        Private adrTpField As AddressType3Choice

        Private deptField As String

        Private subDeptField As String

        Private strtNmField As String

        Private bldgNbField As String

        Private bldgNmField As String

        Private flrField As String

        Private pstBxField As String

        Private roomField As String

        Private pstCdField As String

        Private twnNmField As String

        Private twnLctnNmField As String

        Private dstrctNmField As String

        Private ctrySubDvsnField As String

        Private ctryField As String

        Private adrLineField() As String

        ''' <summary>
        ''' The element order in the file follows the declaration order, AdrTp first and AdrLine
        ''' last, whatever order callers assign the members in.
        ''' </summary>
        Public Property AdrTp() As AddressType3Choice
            Get
                Return Me.adrTpField
            End Get
            Set
                Me.adrTpField = value
            End Set
        End Property

        Public Property Dept() As String
            Get
                Return Me.deptField
            End Get
            Set
                Me.deptField = value
            End Set
        End Property

        Public Property SubDept() As String
            Get
                Return Me.subDeptField
            End Get
            Set
                Me.subDeptField = value
            End Set
        End Property

        Public Property StrtNm() As String
            Get
                Return Me.strtNmField
            End Get
            Set
                Me.strtNmField = value
            End Set
        End Property

        Public Property BldgNb() As String
            Get
                Return Me.bldgNbField
            End Get
            Set
                Me.bldgNbField = value
            End Set
        End Property

        Public Property BldgNm() As String
            Get
                Return Me.bldgNmField
            End Get
            Set
                Me.bldgNmField = value
            End Set
        End Property

        Public Property Flr() As String
            Get
                Return Me.flrField
            End Get
            Set
                Me.flrField = value
            End Set
        End Property

        Public Property PstBx() As String
            Get
                Return Me.pstBxField
            End Get
            Set
                Me.pstBxField = value
            End Set
        End Property

        Public Property Room() As String
            Get
                Return Me.roomField
            End Get
            Set
                Me.roomField = value
            End Set
        End Property

        Public Property PstCd() As String
            Get
                Return Me.pstCdField
            End Get
            Set
                Me.pstCdField = value
            End Set
        End Property

        Public Property TwnNm() As String
            Get
                Return Me.twnNmField
            End Get
            Set
                Me.twnNmField = value
            End Set
        End Property

        Public Property TwnLctnNm() As String
            Get
                Return Me.twnLctnNmField
            End Get
            Set
                Me.twnLctnNmField = value
            End Set
        End Property

        Public Property DstrctNm() As String
            Get
                Return Me.dstrctNmField
            End Get
            Set
                Me.dstrctNmField = value
            End Set
        End Property

        Public Property CtrySubDvsn() As String
            Get
                Return Me.ctrySubDvsnField
            End Get
            Set
                Me.ctrySubDvsnField = value
            End Set
        End Property

        ''' <summary>
        ''' Ctry is a plain string. This class makes no country-code check.
        ''' </summary>
        Public Property Ctry() As String
            Get
                Return Me.ctryField
            End Get
            Set
                Me.ctryField = value
            End Set
        End Property

        ''' <summary>
        ''' AdrLine is an XmlElement array, so each entry becomes its own AdrLine element with no
        ''' wrapper. A Nothing or empty array writes none.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("AdrLine")>
        Public Property AdrLine() As String()
            Get
                Return Me.adrLineField
            End Get
            Set
                Me.adrLineField = value
            End Set
        End Property
    End Class

''' <summary>
''' Item is typed Object, so the runtime type picks the element. An AddressType2Code value writes Cd
''' and a GenericIdentification30 writes Prtry. Any other type makes Serialize throw
''' InvalidOperationException.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class AddressType3Choice

        ''' <summary>
        ''' itemField is typed Object. While it is Nothing, AdrTp is written with no child element.
        ''' </summary>
        Private itemField As Object

        ''' <summary>
        ''' The two mapped types differ, so the runtime type alone selects the element. No choice
        ''' identifier member is needed here, unlike the String choices elsewhere in this file.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(AddressType2Code)),
         System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(GenericIdentification30))>
        Public Property Item() As Object
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property
    End Class

''' <summary>
''' GenericIdentification30 holds three strings, written as Id, Issr and SchmeNm when not Nothing.
''' It is the type mapped to the Prtry branch of AddressType3Choice. Its SchmeNm is plain text, not
''' a choice object.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class GenericIdentification30

        Private idField As String

        Private issrField As String

        Private schmeNmField As String

        Public Property Id() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property

        Public Property Issr() As String
            Get
                Return Me.issrField
            End Get
            Set
                Me.issrField = value
            End Set
        End Property

        Public Property SchmeNm() As String
            Get
                Return Me.schmeNmField
            End Get
            Set
                Me.schmeNmField = value
            End Set
        End Property
    End Class

''' <summary>
''' As with AddressType3Choice, the runtime type of Item picks OrgId or PrvtId, and any other type
''' fails at serialization.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class Party38Choice

        Private itemField As Object

        ''' <summary>
        ''' Only OrganisationIdentification29 and PersonIdentification13 are mapped. Storing a
        ''' similarly named CBIOrganisationIdentification2 or CBIPersonIdentification1 here makes
        ''' Serialize throw, because those belong to CBIParty1Choice.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("OrgId", GetType(OrganisationIdentification29)),
         System.Xml.Serialization.XmlElementAttribute("PrvtId", GetType(PersonIdentification13))>
        Public Property Item() As Object
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property
    End Class

''' <summary>
''' Othr repeats without a wrapper, one element per array entry.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class OrganisationIdentification29

        Private anyBICField As String

        Private lEIField As String

        Private othrField() As GenericOrganisationIdentification1

        ''' <summary>
        ''' OrganisationIdentification29 is written as AnyBIC, LEI, and then one Othr per array
        ''' entry. Each of the first two is omitted while Nothing.
        ''' </summary>
        Public Property AnyBIC() As String
            Get
                Return Me.anyBICField
            End Get
            Set
                Me.anyBICField = value
            End Set
        End Property

        Public Property LEI() As String
            Get
                Return Me.lEIField
            End Get
            Set
                Me.lEIField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("Othr")>
        Public Property Othr() As GenericOrganisationIdentification1()
            Get
                Return Me.othrField
            End Get
            Set
                Me.othrField = value
            End Set
        End Property
    End Class

''' <summary>
''' Unlike CBIGenericIdentification1, this type places SchmeNm between Id and Issr, so the output
''' order is Id, SchmeNm, Issr. Its SchmeNm is a choice object rather than a string.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class GenericOrganisationIdentification1

        Private idField As String

        Private schmeNmField As OrganisationIdentificationSchemeName1Choice

        Private issrField As String

        Public Property Id() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property

        Public Property SchmeNm() As OrganisationIdentificationSchemeName1Choice
            Get
                Return Me.schmeNmField
            End Get
            Set
                Me.schmeNmField = value
            End Set
        End Property

        Public Property Issr() As String
            Get
                Return Me.issrField
            End Get
            Set
                Me.issrField = value
            End Set
        End Property
    End Class

''' <summary>
''' OrganisationIdentificationSchemeName1Choice follows the String choice pattern with
''' ItemChoiceType7 as its selector. Its Item is written as Cd until ItemElementName is changed to
''' Prtry.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class OrganisationIdentificationSchemeName1Choice

        Private itemField As String

        Private itemElementNameField As ItemChoiceType7

        <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),
         System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),
         System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>
        Public Property Item() As String
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ItemElementName() As ItemChoiceType7
            Get
                Return Me.itemElementNameField
            End Get
            Set
                Me.itemElementNameField = value
            End Set
        End Property
    End Class

''' <summary>
''' PersonIdentification13 is written as DtAndPlcOfBirth followed by one Othr element per array
''' entry. A Nothing DtAndPlcOfBirth is omitted, but once it is set its BirthDt is always written.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class PersonIdentification13

        Private dtAndPlcOfBirthField As DateAndPlaceOfBirth1

        Private othrField() As GenericPersonIdentification1

        Public Property DtAndPlcOfBirth() As DateAndPlaceOfBirth1
            Get
                Return Me.dtAndPlcOfBirthField
            End Get
            Set
                Me.dtAndPlcOfBirthField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("Othr")>
        Public Property Othr() As GenericPersonIdentification1()
            Get
                Return Me.othrField
            End Get
            Set
                Me.othrField = value
            End Set
        End Property
    End Class

''' <summary>
''' BirthDt has no Specified companion, so it is always written, as the date of DateTime.MinValue
''' when unset.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class DateAndPlaceOfBirth1

        Private birthDtField As Date

        Private prvcOfBirthField As String

        Private cityOfBirthField As String

        Private ctryOfBirthField As String

        ''' <summary>
        ''' With DataType date the time of day is dropped. For example, a value at 23:30 on a given
        ''' day is written as that calendar date alone.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>
        Public Property BirthDt() As Date
            Get
                Return Me.birthDtField
            End Get
            Set
                Me.birthDtField = value
            End Set
        End Property

        Public Property PrvcOfBirth() As String
            Get
                Return Me.prvcOfBirthField
            End Get
            Set
                Me.prvcOfBirthField = value
            End Set
        End Property

        Public Property CityOfBirth() As String
            Get
                Return Me.cityOfBirthField
            End Get
            Set
                Me.cityOfBirthField = value
            End Set
        End Property

        Public Property CtryOfBirth() As String
            Get
                Return Me.ctryOfBirthField
            End Get
            Set
                Me.ctryOfBirthField = value
            End Set
        End Property
    End Class

''' <summary>
''' GenericPersonIdentification1 has the same shape and order as GenericOrganisationIdentification1:
''' Id, SchmeNm, Issr. Its SchmeNm uses PersonIdentificationSchemeName1Choice instead.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class GenericPersonIdentification1

        Private idField As String

        Private schmeNmField As PersonIdentificationSchemeName1Choice

        Private issrField As String

        Public Property Id() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property

        Public Property SchmeNm() As PersonIdentificationSchemeName1Choice
            Get
                Return Me.schmeNmField
            End Get
            Set
                Me.schmeNmField = value
            End Set
        End Property

        Public Property Issr() As String
            Get
                Return Me.issrField
            End Get
            Set
                Me.issrField = value
            End Set
        End Property
    End Class

''' <summary>
''' PersonIdentificationSchemeName1Choice is a String choice driven by ItemChoiceType8. Cd is used
''' until ItemElementName is set to Prtry.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class PersonIdentificationSchemeName1Choice

        Private itemField As String

        Private itemElementNameField As ItemChoiceType8

        <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),
         System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),
         System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>
        Public Property Item() As String
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ItemElementName() As ItemChoiceType8
            Get
                Return Me.itemElementNameField
            End Get
            Set
                Me.itemElementNameField = value
            End Set
        End Property
    End Class

''' <summary>
''' NmPrfx and PrefrdMtd are enums written only when NmPrfxSpecified or PrefrdMtdSpecified is True.
''' The string members are omitted while Nothing.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class Contact4

        ''' <summary>
        ''' nmPrfxField defaults to DOCT, the first member of NamePrefix2Code, but stays out of the
        ''' file until NmPrfxSpecified is set to True.
        ''' </summary>
        Private nmPrfxField As NamePrefix2Code

        Private nmPrfxFieldSpecified As Boolean

        Private nmField As String

        Private phneNbField As String

        Private mobNbField As String

        Private faxNbField As String

        Private emailAdrField As String

        Private emailPurpField As String

        Private jobTitlField As String

        Private rspnsbltyField As String

        Private deptField As String

        ''' <summary>
        ''' Each entry of othrField becomes its own Othr element, written between Dept and
        ''' PrefrdMtd.
        ''' </summary>
        Private othrField() As OtherContact1

        ''' <summary>
        ''' prefrdMtdField defaults to LETT, the first member of PreferredContactMethod1Code. It is
        ''' written only when PrefrdMtdSpecified is True.
        ''' </summary>
        Private prefrdMtdField As PreferredContactMethod1Code

        Private prefrdMtdFieldSpecified As Boolean

        Public Property NmPrfx() As NamePrefix2Code
            Get
                Return Me.nmPrfxField
            End Get
            Set
                Me.nmPrfxField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property NmPrfxSpecified() As Boolean
            Get
                Return Me.nmPrfxFieldSpecified
            End Get
            Set
                Me.nmPrfxFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' The string members from Nm to Dept are written in declaration order. Each one is left
        ''' out while Nothing and written as an empty element when it is an empty string.
        ''' </summary>
        Public Property Nm() As String
            Get
                Return Me.nmField
            End Get
            Set
                Me.nmField = value
            End Set
        End Property

        Public Property PhneNb() As String
            Get
                Return Me.phneNbField
            End Get
            Set
                Me.phneNbField = value
            End Set
        End Property

        Public Property MobNb() As String
            Get
                Return Me.mobNbField
            End Get
            Set
                Me.mobNbField = value
            End Set
        End Property

        Public Property FaxNb() As String
            Get
                Return Me.faxNbField
            End Get
            Set
                Me.faxNbField = value
            End Set
        End Property

        Public Property EmailAdr() As String
            Get
                Return Me.emailAdrField
            End Get
            Set
                Me.emailAdrField = value
            End Set
        End Property

        Public Property EmailPurp() As String
            Get
                Return Me.emailPurpField
            End Get
            Set
                Me.emailPurpField = value
            End Set
        End Property

        Public Property JobTitl() As String
            Get
                Return Me.jobTitlField
            End Get
            Set
                Me.jobTitlField = value
            End Set
        End Property

        Public Property Rspnsblty() As String
            Get
                Return Me.rspnsbltyField
            End Get
            Set
                Me.rspnsbltyField = value
            End Set
        End Property

        Public Property Dept() As String
            Get
                Return Me.deptField
            End Get
            Set
                Me.deptField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("Othr")>
        Public Property Othr() As OtherContact1()
            Get
                Return Me.othrField
            End Get
            Set
                Me.othrField = value
            End Set
        End Property

        Public Property PrefrdMtd() As PreferredContactMethod1Code
            Get
                Return Me.prefrdMtdField
            End Get
            Set
                Me.prefrdMtdField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property PrefrdMtdSpecified() As Boolean
            Get
                Return Me.prefrdMtdFieldSpecified
            End Get
            Set
                Me.prefrdMtdFieldSpecified = value
            End Set
        End Property
    End Class

''' <summary>
''' OtherContact1 holds two strings, written as ChanlTp then Id. Neither is checked.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class OtherContact1

        Private chanlTpField As String

        Private idField As String

        Public Property ChanlTp() As String
            Get
                Return Me.chanlTpField
            End Get
            Set
                Me.chanlTpField = value
            End Set
        End Property

        Public Property Id() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
    End Class

''' <summary>
''' Ccy becomes an attribute and Value becomes the element text, as in &lt;InstdAmt
''' Ccy="EUR"&gt;12.34&lt;/InstdAmt&gt;. Value is always written. Ccy is omitted while Nothing.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class ActiveOrHistoricCurrencyAndAmount

        ''' <summary>
        ''' Ccy is not validated. Any string is placed in the attribute as given, with the XML
        ''' writer escaping characters that need it.
        ''' </summary>
        Private ccyField As String

        ''' <summary>
        ''' valueField defaults to 0, so an amount whose Value was never assigned is written with 0
        ''' as its text.
        ''' </summary>
        Private valueField As Decimal

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property Ccy() As String
            Get
                Return Me.ccyField
            End Get
            Set
                Me.ccyField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlText on a Decimal writes the number in invariant form with its scale kept: 12.340D is
        ''' written "12.340", not "12.34".
        ''' </summary>
        <System.Xml.Serialization.XmlTextAttribute()>
        Public Property Value() As Decimal
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property
    End Class

''' <summary>
''' Dt and SeqNb are written only when DtSpecified and SeqNbSpecified are True. TaxInformation8 has
''' the same members minus UltmtDbtr.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class TaxInformation7

        Private cdtrField As TaxParty1

        Private dbtrField As TaxParty2

        Private ultmtDbtrField As TaxParty2

        Private admstnZoneField As String

        Private refNbField As String

        Private mtdField As String

        Private ttlTaxblBaseAmtField As ActiveOrHistoricCurrencyAndAmount

        Private ttlTaxAmtField As ActiveOrHistoricCurrencyAndAmount

        Private dtField As Date

        Private dtFieldSpecified As Boolean

        ''' <summary>
        ''' seqNbField is a Decimal, so its text follows the scale rule. 3D is written as 3 and 3.0D
        ''' as 3.0.
        ''' </summary>
        Private seqNbField As Decimal

        Private seqNbFieldSpecified As Boolean

        Private rcrdField() As TaxRecord2

        ''' <summary>
        ''' TaxInformation7 is written in the order Cdtr, Dbtr, UltmtDbtr, AdmstnZone, RefNb, Mtd,
        ''' TtlTaxblBaseAmt, TtlTaxAmt, Dt, SeqNb, Rcrd, each only when present or flagged.
        ''' </summary>
        Public Property Cdtr() As TaxParty1
            Get
                Return Me.cdtrField
            End Get
            Set
                Me.cdtrField = value
            End Set
        End Property

        Public Property Dbtr() As TaxParty2
            Get
                Return Me.dbtrField
            End Get
            Set
                Me.dbtrField = value
            End Set
        End Property

        Public Property UltmtDbtr() As TaxParty2
            Get
                Return Me.ultmtDbtrField
            End Get
            Set
                Me.ultmtDbtrField = value
            End Set
        End Property

        Public Property AdmstnZone() As String
            Get
                Return Me.admstnZoneField
            End Get
            Set
                Me.admstnZoneField = value
            End Set
        End Property

        Public Property RefNb() As String
            Get
                Return Me.refNbField
            End Get
            Set
                Me.refNbField = value
            End Set
        End Property

        Public Property Mtd() As String
            Get
                Return Me.mtdField
            End Get
            Set
                Me.mtdField = value
            End Set
        End Property

        Public Property TtlTaxblBaseAmt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.ttlTaxblBaseAmtField
            End Get
            Set
                Me.ttlTaxblBaseAmtField = value
            End Set
        End Property

        Public Property TtlTaxAmt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.ttlTaxAmtField
            End Get
            Set
                Me.ttlTaxAmtField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>
        Public Property Dt() As Date
            Get
                Return Me.dtField
            End Get
            Set
                Me.dtField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property DtSpecified() As Boolean
            Get
                Return Me.dtFieldSpecified
            End Get
            Set
                Me.dtFieldSpecified = value
            End Set
        End Property

        Public Property SeqNb() As Decimal
            Get
                Return Me.seqNbField
            End Get
            Set
                Me.seqNbField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property SeqNbSpecified() As Boolean
            Get
                Return Me.seqNbFieldSpecified
            End Get
            Set
                Me.seqNbFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Each Rcrd entry becomes its own Rcrd element with no wrapper. A Nothing or empty array
        ''' writes none.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Rcrd")>
        Public Property Rcrd() As TaxRecord2()
            Get
                Return Me.rcrdField
            End Get
            Set
                Me.rcrdField = value
            End Set
        End Property
    End Class

''' <summary>
''' TaxParty1 holds TaxId, RegnId and TaxTp as plain strings. It differs from TaxParty2 only in
''' lacking Authstn, and it is the Cdtr type of both TaxInformation7 and TaxInformation8.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class TaxParty1

        Private taxIdField As String

        Private regnIdField As String

        Private taxTpField As String

        Public Property TaxId() As String
            Get
                Return Me.taxIdField
            End Get
            Set
                Me.taxIdField = value
            End Set
        End Property

        Public Property RegnId() As String
            Get
                Return Me.regnIdField
            End Get
            Set
                Me.regnIdField = value
            End Set
        End Property

        Public Property TaxTp() As String
            Get
                Return Me.taxTpField
            End Get
            Set
                Me.taxTpField = value
            End Set
        End Property
    End Class

''' <summary>
''' TaxParty2 has the same three strings as TaxParty1, followed by Authstn, which is written last
''' and only when set.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class TaxParty2

        Private taxIdField As String

        Private regnIdField As String

        Private taxTpField As String

        Private authstnField As TaxAuthorisation1

        Public Property TaxId() As String
            Get
                Return Me.taxIdField
            End Get
            Set
                Me.taxIdField = value
            End Set
        End Property

        Public Property RegnId() As String
            Get
                Return Me.regnIdField
            End Get
            Set
                Me.regnIdField = value
            End Set
        End Property

        Public Property TaxTp() As String
            Get
                Return Me.taxTpField
            End Get
            Set
                Me.taxTpField = value
            End Set
        End Property

        Public Property Authstn() As TaxAuthorisation1
            Get
                Return Me.authstnField
            End Get
            Set
                Me.authstnField = value
            End Set
        End Property
    End Class

''' <summary>
''' TaxAuthorisation1 is written as Titl then Nm, and both are optional strings.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class TaxAuthorisation1

        Private titlField As String

        Private nmField As String

        Public Property Titl() As String
            Get
                Return Me.titlField
            End Get
            Set
                Me.titlField = value
            End Set
        End Property

        Public Property Nm() As String
            Get
                Return Me.nmField
            End Get
            Set
                Me.nmField = value
            End Set
        End Property
    End Class

''' <summary>
''' Every member of TaxRecord2 is a reference type, so a new TaxRecord2 with nothing set is written
''' as an empty Rcrd element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class TaxRecord2

        Private tpField As String

        Private ctgyField As String

        Private ctgyDtlsField As String

        Private dbtrStsField As String

        Private certIdField As String

        Private frmsCdField As String

        Private prdField As TaxPeriod2

        Private taxAmtField As TaxAmount2

        Private addtlInfField As String

        Public Property Tp() As String
            Get
                Return Me.tpField
            End Get
            Set
                Me.tpField = value
            End Set
        End Property

        Public Property Ctgy() As String
            Get
                Return Me.ctgyField
            End Get
            Set
                Me.ctgyField = value
            End Set
        End Property

        Public Property CtgyDtls() As String
            Get
                Return Me.ctgyDtlsField
            End Get
            Set
                Me.ctgyDtlsField = value
            End Set
        End Property

        Public Property DbtrSts() As String
            Get
                Return Me.dbtrStsField
            End Get
            Set
                Me.dbtrStsField = value
            End Set
        End Property

        Public Property CertId() As String
            Get
                Return Me.certIdField
            End Get
            Set
                Me.certIdField = value
            End Set
        End Property

        Public Property FrmsCd() As String
            Get
                Return Me.frmsCdField
            End Get
            Set
                Me.frmsCdField = value
            End Set
        End Property

        ''' <summary>
        ''' Prd is a TaxPeriod2, whose Yr and Tp need their Specified flags to appear, while FrToDt
        ''' appears whenever it is set.
        ''' </summary>
        Public Property Prd() As TaxPeriod2
            Get
                Return Me.prdField
            End Get
            Set
                Me.prdField = value
            End Set
        End Property

        Public Property TaxAmt() As TaxAmount2
            Get
                Return Me.taxAmtField
            End Get
            Set
                Me.taxAmtField = value
            End Set
        End Property

        Public Property AddtlInf() As String
            Get
                Return Me.addtlInfField
            End Get
            Set
                Me.addtlInfField = value
            End Set
        End Property
    End Class

''' <summary>
''' Yr and Tp are written only when their Specified flags are True. Yr, being a date, loses any time
''' of day.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class TaxPeriod2

        Private yrField As Date

        Private yrFieldSpecified As Boolean

        ''' <summary>
        ''' tpField defaults to MM01, the first member of TaxRecordPeriod1Code. It is written only
        ''' when TpSpecified is True.
        ''' </summary>
        Private tpField As TaxRecordPeriod1Code

        Private tpFieldSpecified As Boolean

        Private frToDtField As DatePeriod2

        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>
        Public Property Yr() As Date
            Get
                Return Me.yrField
            End Get
            Set
                Me.yrField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property YrSpecified() As Boolean
            Get
                Return Me.yrFieldSpecified
            End Get
            Set
                Me.yrFieldSpecified = value
            End Set
        End Property

        Public Property Tp() As TaxRecordPeriod1Code
            Get
                Return Me.tpField
            End Get
            Set
                Me.tpField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property TpSpecified() As Boolean
            Get
                Return Me.tpFieldSpecified
            End Get
            Set
                Me.tpFieldSpecified = value
            End Set
        End Property

        Public Property FrToDt() As DatePeriod2
            Get
                Return Me.frToDtField
            End Get
            Set
                Me.frToDtField = value
            End Set
        End Property
    End Class

''' <summary>
''' FrDt and ToDt have no Specified companions, so both are always written once a DatePeriod2
''' exists, whether or not they were assigned.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class DatePeriod2

        ''' <summary>
        ''' frDtField defaults to DateTime.MinValue. If never assigned, it is written as the date
        ''' 0001-01-01.
        ''' </summary>
        Private frDtField As Date

        Private toDtField As Date

        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>
        Public Property FrDt() As Date
            Get
                Return Me.frDtField
            End Get
            Set
                Me.frDtField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>
        Public Property ToDt() As Date
            Get
                Return Me.toDtField
            End Get
            Set
                Me.toDtField = value
            End Set
        End Property
    End Class

''' <summary>
''' Rate is written only when RateSpecified is True. Dtls repeats without a wrapper.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class TaxAmount2

        ''' <summary>
        ''' rateField is a Decimal written with its scale intact, and only when RateSpecified is
        ''' True.
        ''' </summary>
        Private rateField As Decimal

        Private rateFieldSpecified As Boolean

        Private taxblBaseAmtField As ActiveOrHistoricCurrencyAndAmount

        Private ttlAmtField As ActiveOrHistoricCurrencyAndAmount

        Private dtlsField() As TaxRecordDetails2

        Public Property Rate() As Decimal
            Get
                Return Me.rateField
            End Get
            Set
                Me.rateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property RateSpecified() As Boolean
            Get
                Return Me.rateFieldSpecified
            End Get
            Set
                Me.rateFieldSpecified = value
            End Set
        End Property

        Public Property TaxblBaseAmt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.taxblBaseAmtField
            End Get
            Set
                Me.taxblBaseAmtField = value
            End Set
        End Property

        Public Property TtlAmt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.ttlAmtField
            End Get
            Set
                Me.ttlAmtField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("Dtls")>
        Public Property Dtls() As TaxRecordDetails2()
            Get
                Return Me.dtlsField
            End Get
            Set
                Me.dtlsField = value
            End Set
        End Property
    End Class

''' <summary>
''' TaxRecordDetails2 holds Prd and Amt, both optional objects. Its Prd is the same TaxPeriod2 type
''' used by TaxRecord2, so the same flag rules apply.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class TaxRecordDetails2

        Private prdField As TaxPeriod2

        Private amtField As ActiveOrHistoricCurrencyAndAmount

        Public Property Prd() As TaxPeriod2
            Get
                Return Me.prdField
            End Get
            Set
                Me.prdField = value
            End Set
        End Property

        Public Property Amt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.amtField
            End Get
            Set
                Me.amtField = value
            End Set
        End Property
    End Class

''' <summary>
''' Object choice: a DocumentType3Code value writes Cd and a String writes Prtry. Any other type
''' fails at serialization.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CreditorReferenceType1Choice

        Private itemField As Object

        ''' <summary>
        ''' Only DocumentType3Code is mapped to Cd. A DocumentType6Code value stored here makes
        ''' Serialize throw, even though both enums share some member names.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(DocumentType3Code)),
         System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String))>
        Public Property Item() As Object
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property
    End Class

''' <summary>
''' CreditorReferenceType2 is written as CdOrPrtry then Issr, each omitted while Nothing.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CreditorReferenceType2

        Private cdOrPrtryField As CreditorReferenceType1Choice

        Private issrField As String

        Public Property CdOrPrtry() As CreditorReferenceType1Choice
            Get
                Return Me.cdOrPrtryField
            End Get
            Set
                Me.cdOrPrtryField = value
            End Set
        End Property

        Public Property Issr() As String
            Get
                Return Me.issrField
            End Get
            Set
                Me.issrField = value
            End Set
        End Property
    End Class

''' <summary>
''' CreditorReferenceInformation2 is written as Tp then Ref. Ref is a free string with no check.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CreditorReferenceInformation2

        Private tpField As CreditorReferenceType2

        Private refField As String

        Public Property Tp() As CreditorReferenceType2
            Get
                Return Me.tpField
            End Get
            Set
                Me.tpField = value
            End Set
        End Property

        Public Property Ref() As String
            Get
                Return Me.refField
            End Get
            Set
                Me.refField = value
            End Set
        End Property
    End Class

''' <summary>
''' Same members as RemittanceAmount3. The array members repeat without wrappers.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class RemittanceAmount2

        Private duePyblAmtField As ActiveOrHistoricCurrencyAndAmount

        Private dscntApldAmtField() As DiscountAmountAndType1

        Private cdtNoteAmtField As ActiveOrHistoricCurrencyAndAmount

        Private taxAmtField() As TaxAmountAndType1

        Private adjstmntAmtAndRsnField() As DocumentAdjustment1

        Private rmtdAmtField As ActiveOrHistoricCurrencyAndAmount

        ''' <summary>
        ''' The amounts and arrays are written in declaration order: DuePyblAmt, DscntApldAmt
        ''' entries, CdtNoteAmt, TaxAmt entries, AdjstmntAmtAndRsn entries, RmtdAmt.
        ''' </summary>
        Public Property DuePyblAmt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.duePyblAmtField
            End Get
            Set
                Me.duePyblAmtField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("DscntApldAmt")>
        Public Property DscntApldAmt() As DiscountAmountAndType1()
            Get
                Return Me.dscntApldAmtField
            End Get
            Set
                Me.dscntApldAmtField = value
            End Set
        End Property

        Public Property CdtNoteAmt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.cdtNoteAmtField
            End Get
            Set
                Me.cdtNoteAmtField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("TaxAmt")>
        Public Property TaxAmt() As TaxAmountAndType1()
            Get
                Return Me.taxAmtField
            End Get
            Set
                Me.taxAmtField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("AdjstmntAmtAndRsn")>
        Public Property AdjstmntAmtAndRsn() As DocumentAdjustment1()
            Get
                Return Me.adjstmntAmtAndRsnField
            End Get
            Set
                Me.adjstmntAmtAndRsnField = value
            End Set
        End Property

        Public Property RmtdAmt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.rmtdAmtField
            End Get
            Set
                Me.rmtdAmtField = value
            End Set
        End Property
    End Class

''' <summary>
''' DiscountAmountAndType1 pairs a Tp choice with an Amt. Each is omitted while Nothing.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class DiscountAmountAndType1

        Private tpField As DiscountAmountType1Choice

        Private amtField As ActiveOrHistoricCurrencyAndAmount

        Public Property Tp() As DiscountAmountType1Choice
            Get
                Return Me.tpField
            End Get
            Set
                Me.tpField = value
            End Set
        End Property

        Public Property Amt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.amtField
            End Get
            Set
                Me.amtField = value
            End Set
        End Property
    End Class

''' <summary>
''' DiscountAmountType1Choice is a String choice driven by ItemChoiceType5, and its value is written
''' as Cd by default.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class DiscountAmountType1Choice

        Private itemField As String

        Private itemElementNameField As ItemChoiceType5

        <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),
         System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),
         System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>
        Public Property Item() As String
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ItemElementName() As ItemChoiceType5
            Get
                Return Me.itemElementNameField
            End Get
            Set
                Me.itemElementNameField = value
            End Set
        End Property
    End Class

''' <summary>
''' TaxAmountAndType1 pairs a Tp choice with an Amt, in the same shape as DiscountAmountAndType1.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class TaxAmountAndType1

        Private tpField As TaxAmountType1Choice

        Private amtField As ActiveOrHistoricCurrencyAndAmount

        Public Property Tp() As TaxAmountType1Choice
            Get
                Return Me.tpField
            End Get
            Set
                Me.tpField = value
            End Set
        End Property

        Public Property Amt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.amtField
            End Get
            Set
                Me.amtField = value
            End Set
        End Property
    End Class

''' <summary>
''' TaxAmountType1Choice is a String choice driven by ItemChoiceType6, and its value is written as
''' Cd by default.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class TaxAmountType1Choice

        Private itemField As String

        Private itemElementNameField As ItemChoiceType6

        <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),
         System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),
         System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>
        Public Property Item() As String
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ItemElementName() As ItemChoiceType6
            Get
                Return Me.itemElementNameField
            End Get
            Set
                Me.itemElementNameField = value
            End Set
        End Property
    End Class

''' <summary>
''' CdtDbtInd is written only when CdtDbtIndSpecified is True.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class DocumentAdjustment1

        Private amtField As ActiveOrHistoricCurrencyAndAmount

        ''' <summary>
        ''' cdtDbtIndField defaults to CRDT, the first member of CreditDebitCode, but it is written
        ''' only when CdtDbtIndSpecified is True.
        ''' </summary>
        Private cdtDbtIndField As CreditDebitCode

        Private cdtDbtIndFieldSpecified As Boolean

        Private rsnField As String

        Private addtlInfField As String

        Public Property Amt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.amtField
            End Get
            Set
                Me.amtField = value
            End Set
        End Property

        Public Property CdtDbtInd() As CreditDebitCode
            Get
                Return Me.cdtDbtIndField
            End Get
            Set
                Me.cdtDbtIndField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property CdtDbtIndSpecified() As Boolean
            Get
                Return Me.cdtDbtIndFieldSpecified
            End Get
            Set
                Me.cdtDbtIndFieldSpecified = value
            End Set
        End Property

        Public Property Rsn() As String
            Get
                Return Me.rsnField
            End Get
            Set
                Me.rsnField = value
            End Set
        End Property

        Public Property AddtlInf() As String
            Get
                Return Me.addtlInfField
            End Get
            Set
                Me.addtlInfField = value
            End Set
        End Property
    End Class

''' <summary>
''' RemittanceAmount3 has the same members, order and array mappings as RemittanceAmount2, but it is
''' a separate class, so a change to one does not reach the other.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class RemittanceAmount3

        Private duePyblAmtField As ActiveOrHistoricCurrencyAndAmount

        Private dscntApldAmtField() As DiscountAmountAndType1

        Private cdtNoteAmtField As ActiveOrHistoricCurrencyAndAmount

        Private taxAmtField() As TaxAmountAndType1

        Private adjstmntAmtAndRsnField() As DocumentAdjustment1

        Private rmtdAmtField As ActiveOrHistoricCurrencyAndAmount

        Public Property DuePyblAmt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.duePyblAmtField
            End Get
            Set
                Me.duePyblAmtField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("DscntApldAmt")>
        Public Property DscntApldAmt() As DiscountAmountAndType1()
            Get
                Return Me.dscntApldAmtField
            End Get
            Set
                Me.dscntApldAmtField = value
            End Set
        End Property

        Public Property CdtNoteAmt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.cdtNoteAmtField
            End Get
            Set
                Me.cdtNoteAmtField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("TaxAmt")>
        Public Property TaxAmt() As TaxAmountAndType1()
            Get
                Return Me.taxAmtField
            End Get
            Set
                Me.taxAmtField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("AdjstmntAmtAndRsn")>
        Public Property AdjstmntAmtAndRsn() As DocumentAdjustment1()
            Get
                Return Me.adjstmntAmtAndRsnField
            End Get
            Set
                Me.adjstmntAmtAndRsnField = value
            End Set
        End Property

        Public Property RmtdAmt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.rmtdAmtField
            End Get
            Set
                Me.rmtdAmtField = value
            End Set
        End Property
    End Class

''' <summary>
''' DocumentLineType1Choice is a String choice driven by ItemChoiceType4, and its value is written
''' as Cd by default.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class DocumentLineType1Choice

        Private itemField As String

        Private itemElementNameField As ItemChoiceType4

        <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),
         System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),
         System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>
        Public Property Item() As String
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ItemElementName() As ItemChoiceType4
            Get
                Return Me.itemElementNameField
            End Get
            Set
                Me.itemElementNameField = value
            End Set
        End Property
    End Class

''' <summary>
''' DocumentLineType1 is written as CdOrPrtry then Issr.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class DocumentLineType1

        Private cdOrPrtryField As DocumentLineType1Choice

        Private issrField As String

        Public Property CdOrPrtry() As DocumentLineType1Choice
            Get
                Return Me.cdOrPrtryField
            End Get
            Set
                Me.cdOrPrtryField = value
            End Set
        End Property

        Public Property Issr() As String
            Get
                Return Me.issrField
            End Get
            Set
                Me.issrField = value
            End Set
        End Property
    End Class

''' <summary>
''' RltdDt is written only when RltdDtSpecified is True, and only as a date.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class DocumentLineIdentification1

        Private tpField As DocumentLineType1

        Private nbField As String

        Private rltdDtField As Date

        Private rltdDtFieldSpecified As Boolean

        Public Property Tp() As DocumentLineType1
            Get
                Return Me.tpField
            End Get
            Set
                Me.tpField = value
            End Set
        End Property

        Public Property Nb() As String
            Get
                Return Me.nbField
            End Get
            Set
                Me.nbField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>
        Public Property RltdDt() As Date
            Get
                Return Me.rltdDtField
            End Get
            Set
                Me.rltdDtField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property RltdDtSpecified() As Boolean
            Get
                Return Me.rltdDtFieldSpecified
            End Get
            Set
                Me.rltdDtFieldSpecified = value
            End Set
        End Property
    End Class

''' <summary>
''' In DocumentLineInformation1, Id is an array written as repeated Id elements with no wrapper,
''' followed by Desc and Amt.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class DocumentLineInformation1

        Private idField() As DocumentLineIdentification1

        Private descField As String

        Private amtField As RemittanceAmount3

        <System.Xml.Serialization.XmlElementAttribute("Id")>
        Public Property Id() As DocumentLineIdentification1()
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property

        Public Property Desc() As String
            Get
                Return Me.descField
            End Get
            Set
                Me.descField = value
            End Set
        End Property

        Public Property Amt() As RemittanceAmount3
            Get
                Return Me.amtField
            End Get
            Set
                Me.amtField = value
            End Set
        End Property
    End Class

''' <summary>
''' Object choice: a DocumentType6Code value writes Cd and a String writes Prtry.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class ReferredDocumentType3Choice

        Private itemField As Object

        ''' <summary>
        ''' Only DocumentType6Code is mapped to Cd here. A DocumentType3Code value makes Serialize
        ''' throw.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(DocumentType6Code)),
         System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String))>
        Public Property Item() As Object
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property
    End Class

''' <summary>
''' ReferredDocumentType4 is written as CdOrPrtry then Issr.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class ReferredDocumentType4

        Private cdOrPrtryField As ReferredDocumentType3Choice

        Private issrField As String

        Public Property CdOrPrtry() As ReferredDocumentType3Choice
            Get
                Return Me.cdOrPrtryField
            End Get
            Set
                Me.cdOrPrtryField = value
            End Set
        End Property

        Public Property Issr() As String
            Get
                Return Me.issrField
            End Get
            Set
                Me.issrField = value
            End Set
        End Property
    End Class

''' <summary>
''' ReferredDocumentInformation7 is written as Tp, Nb, RltdDt and then the LineDtls entries. RltdDt
''' appears only when RltdDtSpecified is True.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class ReferredDocumentInformation7

        Private tpField As ReferredDocumentType4

        Private nbField As String

        Private rltdDtField As Date

        Private rltdDtFieldSpecified As Boolean

        Private lineDtlsField() As DocumentLineInformation1

        Public Property Tp() As ReferredDocumentType4
            Get
                Return Me.tpField
            End Get
            Set
                Me.tpField = value
            End Set
        End Property

        Public Property Nb() As String
            Get
                Return Me.nbField
            End Get
            Set
                Me.nbField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>
        Public Property RltdDt() As Date
            Get
                Return Me.rltdDtField
            End Get
            Set
                Me.rltdDtField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property RltdDtSpecified() As Boolean
            Get
                Return Me.rltdDtFieldSpecified
            End Get
            Set
                Me.rltdDtFieldSpecified = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("LineDtls")>
        Public Property LineDtls() As DocumentLineInformation1()
            Get
                Return Me.lineDtlsField
            End Get
            Set
                Me.lineDtlsField = value
            End Set
        End Property
    End Class

''' <summary>
''' Every array member repeats without a wrapper, and Nothing members are omitted.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class StructuredRemittanceInformation16

        Private rfrdDocInfField() As ReferredDocumentInformation7

        Private rfrdDocAmtField As RemittanceAmount2

        Private cdtrRefInfField As CreditorReferenceInformation2

        Private invcrField As PartyIdentification135

        Private invceeField As PartyIdentification135

        Private taxRmtField As TaxInformation7

        Private grnshmtRmtField As Garnishment3

        ''' <summary>
        ''' Each AddtlRmtInf string becomes its own element. Entries are written as given, with no
        ''' length check.
        ''' </summary>
        Private addtlRmtInfField() As String

        <System.Xml.Serialization.XmlElementAttribute("RfrdDocInf")>
        Public Property RfrdDocInf() As ReferredDocumentInformation7()
            Get
                Return Me.rfrdDocInfField
            End Get
            Set
                Me.rfrdDocInfField = value
            End Set
        End Property

        Public Property RfrdDocAmt() As RemittanceAmount2
            Get
                Return Me.rfrdDocAmtField
            End Get
            Set
                Me.rfrdDocAmtField = value
            End Set
        End Property

        Public Property CdtrRefInf() As CreditorReferenceInformation2
            Get
                Return Me.cdtrRefInfField
            End Get
            Set
                Me.cdtrRefInfField = value
            End Set
        End Property

        Public Property Invcr() As PartyIdentification135
            Get
                Return Me.invcrField
            End Get
            Set
                Me.invcrField = value
            End Set
        End Property

        Public Property Invcee() As PartyIdentification135
            Get
                Return Me.invceeField
            End Get
            Set
                Me.invceeField = value
            End Set
        End Property

        Public Property TaxRmt() As TaxInformation7
            Get
                Return Me.taxRmtField
            End Get
            Set
                Me.taxRmtField = value
            End Set
        End Property

        Public Property GrnshmtRmt() As Garnishment3
            Get
                Return Me.grnshmtRmtField
            End Get
            Set
                Me.grnshmtRmtField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("AddtlRmtInf")>
        Public Property AddtlRmtInf() As String()
            Get
                Return Me.addtlRmtInfField
            End Get
            Set
                Me.addtlRmtInfField = value
            End Set
        End Property
    End Class

''' <summary>
''' AddCreditTransfer sets only Ustrd. Strd stays Nothing and is not written.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class RemittanceInformation16

        ''' <summary>
        ''' AddCreditTransfer stores the caller's array here directly. Its entries become Ustrd
        ''' elements in array order.
        ''' </summary>
        Private ustrdField() As String

        ''' <summary>
        ''' strdField stays Nothing in this class, so no Strd element is produced by
        ''' AddCreditTransfer.
        ''' </summary>
        Private strdField() As StructuredRemittanceInformation16

        <System.Xml.Serialization.XmlElementAttribute("Ustrd")>
        Public Property Ustrd() As String()
            Get
                Return Me.ustrdField
            End Get
            Set
                Me.ustrdField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("Strd")>
        Public Property Strd() As StructuredRemittanceInformation16()
            Get
                Return Me.strdField
            End Get
            Set
                Me.strdField = value
            End Set
        End Property
    End Class

''' <summary>
''' Mtd has no Specified companion, so it is always written, as FAXI, the first enum member, when
''' unset.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIRemittanceLocationData1

        ''' <summary>
        ''' mtdField defaults to FAXI, and with no Specified companion it is always written.
        ''' </summary>
        Private mtdField As CBIRemittanceLocationMethod1Code

        Private elctrncAdrField As String

        Public Property Mtd() As CBIRemittanceLocationMethod1Code
            Get
                Return Me.mtdField
            End Get
            Set
                Me.mtdField = value
            End Set
        End Property

        Public Property ElctrncAdr() As String
            Get
                Return Me.elctrncAdrField
            End Get
            Set
                Me.elctrncAdrField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIRemittanceLocation1 is written as RmtId followed by one RmtLctnDtls element per entry.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIRemittanceLocation1

        Private rmtIdField As String

        Private rmtLctnDtlsField() As CBIRemittanceLocationData1

        Public Property RmtId() As String
            Get
                Return Me.rmtIdField
            End Get
            Set
                Me.rmtIdField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("RmtLctnDtls")>
        Public Property RmtLctnDtls() As CBIRemittanceLocationData1()
            Get
                Return Me.rmtLctnDtlsField
            End Get
            Set
                Me.rmtLctnDtlsField = value
            End Set
        End Property
    End Class

''' <summary>
''' TaxInformation8 is the Tax type of CBICreditTransferTransactionInformation. AddCreditTransfer
''' never assigns it, so no Tax element appears in files built by this class.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class TaxInformation8

        Private cdtrField As TaxParty1

        Private dbtrField As TaxParty2

        Private admstnZoneField As String

        Private refNbField As String

        Private mtdField As String

        Private ttlTaxblBaseAmtField As ActiveOrHistoricCurrencyAndAmount

        Private ttlTaxAmtField As ActiveOrHistoricCurrencyAndAmount

        Private dtField As Date

        Private dtFieldSpecified As Boolean

        Private seqNbField As Decimal

        Private seqNbFieldSpecified As Boolean

        Private rcrdField() As TaxRecord2

        Public Property Cdtr() As TaxParty1
            Get
                Return Me.cdtrField
            End Get
            Set
                Me.cdtrField = value
            End Set
        End Property

        Public Property Dbtr() As TaxParty2
            Get
                Return Me.dbtrField
            End Get
            Set
                Me.dbtrField = value
            End Set
        End Property

        Public Property AdmstnZone() As String
            Get
                Return Me.admstnZoneField
            End Get
            Set
                Me.admstnZoneField = value
            End Set
        End Property

        Public Property RefNb() As String
            Get
                Return Me.refNbField
            End Get
            Set
                Me.refNbField = value
            End Set
        End Property

        Public Property Mtd() As String
            Get
                Return Me.mtdField
            End Get
            Set
                Me.mtdField = value
            End Set
        End Property

        Public Property TtlTaxblBaseAmt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.ttlTaxblBaseAmtField
            End Get
            Set
                Me.ttlTaxblBaseAmtField = value
            End Set
        End Property

        Public Property TtlTaxAmt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.ttlTaxAmtField
            End Get
            Set
                Me.ttlTaxAmtField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>
        Public Property Dt() As Date
            Get
                Return Me.dtField
            End Get
            Set
                Me.dtField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property DtSpecified() As Boolean
            Get
                Return Me.dtFieldSpecified
            End Get
            Set
                Me.dtFieldSpecified = value
            End Set
        End Property

        Public Property SeqNb() As Decimal
            Get
                Return Me.seqNbField
            End Get
            Set
                Me.seqNbField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property SeqNbSpecified() As Boolean
            Get
                Return Me.seqNbFieldSpecified
            End Get
            Set
                Me.seqNbFieldSpecified = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("Rcrd")>
        Public Property Rcrd() As TaxRecord2()
            Get
                Return Me.rcrdField
            End Get
            Set
                Me.rcrdField = value
            End Set
        End Property
    End Class

''' <summary>
''' Cd has no Specified companion, so it is always written, as INF when unset.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIStructuredRegulatoryReporting1

        ''' <summary>
        ''' cdField defaults to INF, the first member of CBIStructuredRegulatoryReporting1CD.
        ''' </summary>
        Private cdField As CBIStructuredRegulatoryReporting1CD

        Private amtField As ActiveOrHistoricCurrencyAndAmount

        Private infField As String

        Public Property Cd() As CBIStructuredRegulatoryReporting1CD
            Get
                Return Me.cdField
            End Get
            Set
                Me.cdField = value
            End Set
        End Property

        Public Property Amt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.amtField
            End Get
            Set
                Me.amtField = value
            End Set
        End Property

        Public Property Inf() As String
            Get
                Return Me.infField
            End Get
            Set
                Me.infField = value
            End Set
        End Property
    End Class

''' <summary>
''' DbtCdtRptgInd is always written. DEBT is the only value it can hold.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIRegulatoryReporting1

        ''' <summary>
        ''' dbtCdtRptgIndField can only be DEBT by member name. Any other number cast into it would
        ''' make Serialize throw.
        ''' </summary>
        Private dbtCdtRptgIndField As CBIRegulatoryReportingType1Code

        Private dtlsField As CBIStructuredRegulatoryReporting1

        Public Property DbtCdtRptgInd() As CBIRegulatoryReportingType1Code
            Get
                Return Me.dbtCdtRptgIndField
            End Get
            Set
                Me.dbtCdtRptgIndField = value
            End Set
        End Property

        Public Property Dtls() As CBIStructuredRegulatoryReporting1
            Get
                Return Me.dtlsField
            End Get
            Set
                Me.dtlsField = value
            End Set
        End Property
    End Class

''' <summary>
''' Purpose1Choice is a String choice driven by ItemChoiceType3, and its value is written as Cd by
''' default.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class Purpose1Choice

        Private itemField As String

        Private itemElementNameField As ItemChoiceType3

        <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),
         System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),
         System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>
        Public Property Item() As String
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ItemElementName() As ItemChoiceType3
            Get
                Return Me.itemElementNameField
            End Get
            Set
                Me.itemElementNameField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIGenericIdentification2 has the same members as CBIGenericIdentification1 but is a distinct
''' type. It fills CBIOrganisationIdentification4.Othr.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIGenericIdentification2

        Private idField As String

        Private issrField As String

        Public Property Id() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property

        Public Property Issr() As String
            Get
                Return Me.issrField
            End Get
            Set
                Me.issrField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIOrganisationIdentification4 holds a single Othr, not an array, so it can carry only one
''' identification.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIOrganisationIdentification4

        Private othrField As CBIGenericIdentification2

        Public Property Othr() As CBIGenericIdentification2
            Get
                Return Me.othrField
            End Get
            Set
                Me.othrField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIIdType3 wraps one CBIOrganisationIdentification4 as OrgId. It has no PrvtId branch.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIIdType3

        Private orgIdField As CBIOrganisationIdentification4

        Public Property OrgId() As CBIOrganisationIdentification4
            Get
                Return Me.orgIdField
            End Get
            Set
                Me.orgIdField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIPartyIdentification5 is written as Nm then Id. It is the DestCdtrRsp type, which
''' AddCreditTransfer does not set.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIPartyIdentification5

        Private nmField As String

        Private idField As CBIIdType3

        Public Property Nm() As String
            Get
                Return Me.nmField
            End Get
            Set
                Me.nmField = value
            End Set
        End Property

        Public Property Id() As CBIIdType3
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
    End Class

''' <summary>
''' Cd is written only when CdSpecified is True.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class InstructionForCreditorAgent1

        ''' <summary>
        ''' cdField defaults to CHQB, the first member of Instruction3Code, and is written only when
        ''' CdSpecified is True.
        ''' </summary>
        Private cdField As Instruction3Code

        Private cdFieldSpecified As Boolean

        Private instrInfField As String

        Public Property Cd() As Instruction3Code
            Get
                Return Me.cdField
            End Get
            Set
                Me.cdField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property CdSpecified() As Boolean
            Get
                Return Me.cdFieldSpecified
            End Get
            Set
                Me.cdFieldSpecified = value
            End Set
        End Property

        Public Property InstrInf() As String
            Get
                Return Me.instrInfField
            End Get
            Set
                Me.instrInfField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBICashAccount3 holds only Id, so the Cdtr account in a file carries nothing but its IBAN.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBICashAccount3

        Private idField As CBIAccountIdentification1

        Public Property Id() As CBIAccountIdentification1
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIAccountIdentification1 is the Id type of CBICashAccount1, CBICashAccount2 and
''' CBICashAccount3. IBAN is its only member.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIAccountIdentification1

        Private iBANField As String

        Public Property IBAN() As String
            Get
                Return Me.iBANField
            End Get
            Set
                Me.iBANField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIPersonIdentification1 holds one Othr. It is what AddCreditTransfer stores in
''' CBIParty1Choice.Item, producing PrvtId.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIPersonIdentification1

        Private othrField As CBIGenericIdentification1

        Public Property Othr() As CBIGenericIdentification1
            Get
                Return Me.othrField
            End Get
            Set
                Me.othrField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIOrganisationIdentification2 is the OrgId branch of CBIParty1Choice and is written as AnyBIC,
''' LEI, Othr. This class never creates it.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIOrganisationIdentification2

        Private anyBICField As String

        Private lEIField As String

        Private othrField As CBIGenericIdentification1

        Public Property AnyBIC() As String
            Get
                Return Me.anyBICField
            End Get
            Set
                Me.anyBICField = value
            End Set
        End Property

        Public Property LEI() As String
            Get
                Return Me.lEIField
            End Get
            Set
                Me.lEIField = value
            End Set
        End Property

        Public Property Othr() As CBIGenericIdentification1
            Get
                Return Me.othrField
            End Get
            Set
                Me.othrField = value
            End Set
        End Property
    End Class

''' <summary>
''' AddCreditTransfer stores a CBIPersonIdentification1 here, which the mapping writes as PrvtId.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIParty1Choice

        Private itemField As Object

        ''' <summary>
        ''' Any Item other than Nothing, a CBIOrganisationIdentification2 or a
        ''' CBIPersonIdentification1 makes Serialize throw.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("OrgId", GetType(CBIOrganisationIdentification2)),
         System.Xml.Serialization.XmlElementAttribute("PrvtId", GetType(CBIPersonIdentification1))>
        Public Property Item() As Object
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIPartyIdentification3 is the type of Cdtr and UltmtCdtr. AddCreditTransfer fills Nm, PstlAdr
''' and Id for Cdtr and leaves UltmtCdtr Nothing.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIPartyIdentification3

        Private nmField As String

        Private pstlAdrField As CBIPostalAddress24

        Private idField As CBIParty1Choice

        Private ctryOfResField As String

        Public Property Nm() As String
            Get
                Return Me.nmField
            End Get
            Set
                Me.nmField = value
            End Set
        End Property

        Public Property PstlAdr() As CBIPostalAddress24
            Get
                Return Me.pstlAdrField
            End Get
            Set
                Me.pstlAdrField = value
            End Set
        End Property

        Public Property Id() As CBIParty1Choice
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property

        Public Property CtryOfRes() As String
            Get
                Return Me.ctryOfResField
            End Get
            Set
                Me.ctryOfResField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIPostalAddress24 has the same members and order as PostalAddress24. It is the address type
''' used by AddHeader and AddCreditTransfer.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIPostalAddress24

        Private adrTpField As AddressType3Choice

        Private deptField As String

        Private subDeptField As String

        Private strtNmField As String

        Private bldgNbField As String

        Private bldgNmField As String

        Private flrField As String

        Private pstBxField As String

        Private roomField As String

        Private pstCdField As String

        Private twnNmField As String

        Private twnLctnNmField As String

        Private dstrctNmField As String

        Private ctrySubDvsnField As String

        Private ctryField As String

        Private adrLineField() As String

        Public Property AdrTp() As AddressType3Choice
            Get
                Return Me.adrTpField
            End Get
            Set
                Me.adrTpField = value
            End Set
        End Property

        Public Property Dept() As String
            Get
                Return Me.deptField
            End Get
            Set
                Me.deptField = value
            End Set
        End Property

        Public Property SubDept() As String
            Get
                Return Me.subDeptField
            End Get
            Set
                Me.subDeptField = value
            End Set
        End Property

        Public Property StrtNm() As String
            Get
                Return Me.strtNmField
            End Get
            Set
                Me.strtNmField = value
            End Set
        End Property

        Public Property BldgNb() As String
            Get
                Return Me.bldgNbField
            End Get
            Set
                Me.bldgNbField = value
            End Set
        End Property

        Public Property BldgNm() As String
            Get
                Return Me.bldgNmField
            End Get
            Set
                Me.bldgNmField = value
            End Set
        End Property

        Public Property Flr() As String
            Get
                Return Me.flrField
            End Get
            Set
                Me.flrField = value
            End Set
        End Property

        Public Property PstBx() As String
            Get
                Return Me.pstBxField
            End Get
            Set
                Me.pstBxField = value
            End Set
        End Property

        Public Property Room() As String
            Get
                Return Me.roomField
            End Get
            Set
                Me.roomField = value
            End Set
        End Property

        Public Property PstCd() As String
            Get
                Return Me.pstCdField
            End Get
            Set
                Me.pstCdField = value
            End Set
        End Property

        Public Property TwnNm() As String
            Get
                Return Me.twnNmField
            End Get
            Set
                Me.twnNmField = value
            End Set
        End Property

        Public Property TwnLctnNm() As String
            Get
                Return Me.twnLctnNmField
            End Get
            Set
                Me.twnLctnNmField = value
            End Set
        End Property

        Public Property DstrctNm() As String
            Get
                Return Me.dstrctNmField
            End Get
            Set
                Me.dstrctNmField = value
            End Set
        End Property

        Public Property CtrySubDvsn() As String
            Get
                Return Me.ctrySubDvsnField
            End Get
            Set
                Me.ctrySubDvsnField = value
            End Set
        End Property

        Public Property Ctry() As String
            Get
                Return Me.ctryField
            End Get
            Set
                Me.ctryField = value
            End Set
        End Property

        ''' <summary>
        ''' AdrLine entries are written as repeated AdrLine elements. AddHeader and
        ''' AddCreditTransfer put at most two entries here.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("AdrLine")>
        Public Property AdrLine() As String()
            Get
                Return Me.adrLineField
            End Get
            Set
                Me.adrLineField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIFinancialInstitutionIdentification2 holds only BICFI, so a CdtrAgt built on it could carry a
''' BIC and nothing else.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIFinancialInstitutionIdentification2

        Private bICFIField As String

        Public Property BICFI() As String
            Get
                Return Me.bICFIField
            End Get
            Set
                Me.bICFIField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIBranchAndFinancialInstitutionIdentification3 is the CdtrAgt type. It stays Nothing in
''' transfers built by this class.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIBranchAndFinancialInstitutionIdentification3

        Private finInstnIdField As CBIFinancialInstitutionIdentification2

        Public Property FinInstnId() As CBIFinancialInstitutionIdentification2
            Get
                Return Me.finInstnIdField
            End Get
            Set
                Me.finInstnIdField = value
            End Set
        End Property
    End Class

''' <summary>
''' ChqTp is written only when ChqTpSpecified is True.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBICheque1

        ''' <summary>
        ''' chqTpField defaults to CCCH, the first member of CBIChequeType1Code, and is written only
        ''' when ChqTpSpecified is True.
        ''' </summary>
        Private chqTpField As CBIChequeType1Code

        Private chqTpFieldSpecified As Boolean

        Public Property ChqTp() As CBIChequeType1Code
            Get
                Return Me.chqTpField
            End Get
            Set
                Me.chqTpField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ChqTpSpecified() As Boolean
            Get
                Return Me.chqTpFieldSpecified
            End Get
            Set
                Me.chqTpFieldSpecified = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIAmountType1 holds only InstdAmt, so Amt in a transfer has exactly one child when InstdAmt is
''' set.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIAmountType1

        Private instdAmtField As ActiveOrHistoricCurrencyAndAmount

        Public Property InstdAmt() As ActiveOrHistoricCurrencyAndAmount
            Get
                Return Me.instdAmtField
            End Get
            Set
                Me.instdAmtField = value
            End Set
        End Property
    End Class

''' <summary>
''' ItemElementName defaults to Cd. AddCreditTransfer relies on that default.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CategoryPurpose1Choice

        Private itemField As String

        Private itemElementNameField As ItemChoiceType2

        <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),
         System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),
         System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>
        Public Property Item() As String
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ItemElementName() As ItemChoiceType2
            Get
                Return Me.itemElementNameField
            End Get
            Set
                Me.itemElementNameField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBILocalInstrument1 holds a single Prtry string. It is the LclInstrm type of each transfer's
''' PmtTpInf, left Nothing by AddCreditTransfer.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBILocalInstrument1

        Private prtryField As String

        Public Property Prtry() As String
            Get
                Return Me.prtryField
            End Get
            Set
                Me.prtryField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIServiceLevel2 holds a single Prtry string, unlike the enum-based CBIServiceLevel1 used at the
''' PmtInf level.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIServiceLevel2

        Private prtryField As String

        Public Property Prtry() As String
            Get
                Return Me.prtryField
            End Get
            Set
                Me.prtryField = value
            End Set
        End Property
    End Class

''' <summary>
''' Each transfer's PmtTpInf is written as SvcLvl, LclInstrm, CtgyPurp. Only CtgyPurp is set by
''' AddCreditTransfer.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIPaymentTypeInformation2

        Private svcLvlField As CBIServiceLevel2

        Private lclInstrmField As CBILocalInstrument1

        Private ctgyPurpField As CategoryPurpose1Choice

        Public Property SvcLvl() As CBIServiceLevel2
            Get
                Return Me.svcLvlField
            End Get
            Set
                Me.svcLvlField = value
            End Set
        End Property

        Public Property LclInstrm() As CBILocalInstrument1
            Get
                Return Me.lclInstrmField
            End Get
            Set
                Me.lclInstrmField = value
            End Set
        End Property

        Public Property CtgyPurp() As CategoryPurpose1Choice
            Get
                Return Me.ctgyPurpField
            End Get
            Set
                Me.ctgyPurpField = value
            End Set
        End Property
    End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class PaymentIdentification1

        Private instrIdField As String

        Private endToEndIdField As String

        ''' <summary>
        ''' uETRField stays Nothing in transfers built by this class, so PmtId carries only InstrId
        ''' and EndToEndId.
        ''' </summary>
        Private uETRField As String

        Public Property InstrId() As String
            Get
                Return Me.instrIdField
            End Get
            Set
                Me.instrIdField = value
            End Set
        End Property

        Public Property EndToEndId() As String
            Get
                Return Me.endToEndIdField
            End Get
            Set
                Me.endToEndIdField = value
            End Set
        End Property

        Public Property UETR() As String
            Get
                Return Me.uETRField
            End Get
            Set
                Me.uETRField = value
            End Set
        End Property
    End Class

''' <summary>
''' AddCreditTransfer fills PmtId, PmtTpInf, Amt, Cdtr, CdtrAcct and RmtInf. The other members stay
''' Nothing and are omitted. SrvInf is written only when SrvInfSpecified is True.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBICreditTransferTransactionInformation

        Private pmtIdField As PaymentIdentification1

        Private pmtTpInfField As CBIPaymentTypeInformation2

        Private amtField As CBIAmountType1

        ''' <summary>
        ''' chqInstrField stays Nothing here, so no cheque element appears even when PmtMtd is CHK.
        ''' </summary>
        Private chqInstrField As CBICheque1

        Private ultmtDbtrField As CBIPartyIdentification2

        ''' <summary>
        ''' srvInfField can only hold ESBEN by member name. It is written only when SrvInfSpecified
        ''' is True.
        ''' </summary>
        Private srvInfField As CBISrvInf1

        Private srvInfFieldSpecified As Boolean

        Private cdtrAgtField As CBIBranchAndFinancialInstitutionIdentification3

        Private cdtrField As CBIPartyIdentification3

        Private cdtrAcctField As CBICashAccount3

        Private ultmtCdtrField As CBIPartyIdentification3

        ''' <summary>
        ''' Each InstrForCdtrAgt entry becomes its own element. AddCreditTransfer leaves the array
        ''' Nothing, so none is written.
        ''' </summary>
        Private instrForCdtrAgtField() As InstructionForCreditorAgent1

        Private destCdtrRspField As CBIPartyIdentification5

        Private purpField As Purpose1Choice

        Private rgltryRptgField() As CBIRegulatoryReporting1

        Private taxField As TaxInformation8

        Private rltdRmtInfField() As CBIRemittanceLocation1

        Private rmtInfField As RemittanceInformation16

        ''' <summary>
        ''' A transfer is written in the order PmtId, PmtTpInf, Amt, ChqInstr, UltmtDbtr, SrvInf,
        ''' CdtrAgt, Cdtr, CdtrAcct, UltmtCdtr, InstrForCdtrAgt, DestCdtrRsp, Purp, RgltryRptg, Tax,
        ''' RltdRmtInf, RmtInf.
        ''' </summary>
        Public Property PmtId() As PaymentIdentification1
            Get
                Return Me.pmtIdField
            End Get
            Set
                Me.pmtIdField = value
            End Set
        End Property

        Public Property PmtTpInf() As CBIPaymentTypeInformation2
            Get
                Return Me.pmtTpInfField
            End Get
            Set
                Me.pmtTpInfField = value
            End Set
        End Property

        Public Property Amt() As CBIAmountType1
            Get
                Return Me.amtField
            End Get
            Set
                Me.amtField = value
            End Set
        End Property

        Public Property ChqInstr() As CBICheque1
            Get
                Return Me.chqInstrField
            End Get
            Set
                Me.chqInstrField = value
            End Set
        End Property

        Public Property UltmtDbtr() As CBIPartyIdentification2
            Get
                Return Me.ultmtDbtrField
            End Get
            Set
                Me.ultmtDbtrField = value
            End Set
        End Property

        Public Property SrvInf() As CBISrvInf1
            Get
                Return Me.srvInfField
            End Get
            Set
                Me.srvInfField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property SrvInfSpecified() As Boolean
            Get
                Return Me.srvInfFieldSpecified
            End Get
            Set
                Me.srvInfFieldSpecified = value
            End Set
        End Property

        Public Property CdtrAgt() As CBIBranchAndFinancialInstitutionIdentification3
            Get
                Return Me.cdtrAgtField
            End Get
            Set
                Me.cdtrAgtField = value
            End Set
        End Property

        Public Property Cdtr() As CBIPartyIdentification3
            Get
                Return Me.cdtrField
            End Get
            Set
                Me.cdtrField = value
            End Set
        End Property

        Public Property CdtrAcct() As CBICashAccount3
            Get
                Return Me.cdtrAcctField
            End Get
            Set
                Me.cdtrAcctField = value
            End Set
        End Property

        Public Property UltmtCdtr() As CBIPartyIdentification3
            Get
                Return Me.ultmtCdtrField
            End Get
            Set
                Me.ultmtCdtrField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("InstrForCdtrAgt")>
        Public Property InstrForCdtrAgt() As InstructionForCreditorAgent1()
            Get
                Return Me.instrForCdtrAgtField
            End Get
            Set
                Me.instrForCdtrAgtField = value
            End Set
        End Property

        Public Property DestCdtrRsp() As CBIPartyIdentification5
            Get
                Return Me.destCdtrRspField
            End Get
            Set
                Me.destCdtrRspField = value
            End Set
        End Property

        Public Property Purp() As Purpose1Choice
            Get
                Return Me.purpField
            End Get
            Set
                Me.purpField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("RgltryRptg")>
        Public Property RgltryRptg() As CBIRegulatoryReporting1()
            Get
                Return Me.rgltryRptgField
            End Get
            Set
                Me.rgltryRptgField = value
            End Set
        End Property

        Public Property Tax() As TaxInformation8
            Get
                Return Me.taxField
            End Get
            Set
                Me.taxField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("RltdRmtInf")>
        Public Property RltdRmtInf() As CBIRemittanceLocation1()
            Get
                Return Me.rltdRmtInfField
            End Get
            Set
                Me.rltdRmtInfField = value
            End Set
        End Property

        Public Property RmtInf() As RemittanceInformation16
            Get
                Return Me.rmtInfField
            End Get
            Set
                Me.rmtInfField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIPartyIdentification2 is the UltmtDbtr type both in PmtInf and in each transfer. This class
''' sets it in neither place.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIPartyIdentification2

        Private nmField As String

        Private pstlAdrField As CBIPostalAddress24

        Private idField As CBIIdType2

        Private ctryOfResField As String

        Public Property Nm() As String
            Get
                Return Me.nmField
            End Get
            Set
                Me.nmField = value
            End Set
        End Property

        Public Property PstlAdr() As CBIPostalAddress24
            Get
                Return Me.pstlAdrField
            End Get
            Set
                Me.pstlAdrField = value
            End Set
        End Property

        Public Property Id() As CBIIdType2
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property

        Public Property CtryOfRes() As String
            Get
                Return Me.ctryOfResField
            End Get
            Set
                Me.ctryOfResField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIIdType2 holds one OrgId object, not an array. That is why the Dbtr identification carries
''' exactly one Othr.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIIdType2

        Private orgIdField As CBIOrganisationIdentification3

        Public Property OrgId() As CBIOrganisationIdentification3
            Get
                Return Me.orgIdField
            End Get
            Set
                Me.orgIdField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIOrganisationIdentification3 is written as AnyBIC, LEI, Othr. AddHeader sets only Othr.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIOrganisationIdentification3

        Private anyBICField As String

        Private lEIField As String

        Private othrField As CBIGenericIdentification1

        Public Property AnyBIC() As String
            Get
                Return Me.anyBICField
            End Get
            Set
                Me.anyBICField = value
            End Set
        End Property

        Public Property LEI() As String
            Get
                Return Me.lEIField
            End Get
            Set
                Me.lEIField = value
            End Set
        End Property

        Public Property Othr() As CBIGenericIdentification1
            Get
                Return Me.othrField
            End Get
            Set
                Me.othrField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBICashAccount1 is the ChrgsAcct type and holds only Id. ChrgsAcct stays Nothing in this class.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBICashAccount1

        Private idField As CBIAccountIdentification1

        Public Property Id() As CBIAccountIdentification1
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIFinancialInstitutionIdentification3 is the FinInstnId of DbtrAgt. AddHeader fills BICFI when
''' it is non-blank and always fills ClrSysMmbId.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIFinancialInstitutionIdentification3

        Private bICFIField As String

        Private clrSysMmbIdField As CBIClearingSystemMemberIdentification1

        Private lEIField As String

        Public Property BICFI() As String
            Get
                Return Me.bICFIField
            End Get
            Set
                Me.bICFIField = value
            End Set
        End Property

        Public Property ClrSysMmbId() As CBIClearingSystemMemberIdentification1
            Get
                Return Me.clrSysMmbIdField
            End Get
            Set
                Me.clrSysMmbIdField = value
            End Set
        End Property

        Public Property LEI() As String
            Get
                Return Me.lEIField
            End Get
            Set
                Me.lEIField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIClearingSystemMemberIdentification1 holds a single MmbId string. An instance whose MmbId is
''' Nothing is written as an empty element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIClearingSystemMemberIdentification1

        Private mmbIdField As String

        Public Property MmbId() As String
            Get
                Return Me.mmbIdField
            End Get
            Set
                Me.mmbIdField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIBranchAndFinancialInstitutionIdentification2 is the DbtrAgt type and wraps one FinInstnId.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIBranchAndFinancialInstitutionIdentification2

        Private finInstnIdField As CBIFinancialInstitutionIdentification3

        Public Property FinInstnId() As CBIFinancialInstitutionIdentification3
            Get
                Return Me.finInstnIdField
            End Get
            Set
                Me.finInstnIdField = value
            End Set
        End Property
    End Class

''' <summary>
''' CashAccountType2Choice is a String choice driven by ItemChoiceType1. It is the Tp of
''' CBICashAccount2, which stays Nothing here.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CashAccountType2Choice

        Private itemField As String

        Private itemElementNameField As ItemChoiceType1

        <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),
         System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),
         System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>
        Public Property Item() As String
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ItemElementName() As ItemChoiceType1
            Get
                Return Me.itemElementNameField
            End Get
            Set
                Me.itemElementNameField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBICashAccount2 is the DbtrAcct type, written as Id then Tp.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBICashAccount2

        Private idField As CBIAccountIdentification1

        Private tpField As CashAccountType2Choice

        Public Property Id() As CBIAccountIdentification1
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property

        Public Property Tp() As CashAccountType2Choice
            Get
                Return Me.tpField
            End Get
            Set
                Me.tpField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIPartyIdentification4 is the Dbtr type and has the same members as CBIPartyIdentification2, as
''' a separate class.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIPartyIdentification4

        Private nmField As String

        Private pstlAdrField As CBIPostalAddress24

        Private idField As CBIIdType2

        Private ctryOfResField As String

        Public Property Nm() As String
            Get
                Return Me.nmField
            End Get
            Set
                Me.nmField = value
            End Set
        End Property

        Public Property PstlAdr() As CBIPostalAddress24
            Get
                Return Me.pstlAdrField
            End Get
            Set
                Me.pstlAdrField = value
            End Set
        End Property

        Public Property Id() As CBIIdType2
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property

        Public Property CtryOfRes() As String
            Get
                Return Me.ctryOfResField
            End Get
            Set
                Me.ctryOfResField = value
            End Set
        End Property
    End Class

''' <summary>
''' Item is a Date, so it is always written. Its element name and format come from ItemElementName,
''' which defaults to Dt.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class DateAndDateTime2Choice

        ''' <summary>
        ''' itemField defaults to DateTime.MinValue. An unassigned ReqdExctnDt would therefore be
        ''' written as 0001-01-01 under the default Dt choice.
        ''' </summary>
        Private itemField As Date

        Private itemElementNameField As ItemChoiceType

        ''' <summary>
        ''' Both mappings share the type Date, so ItemElementName alone chooses between them. Dt
        ''' carries DataType "date", and DtTm is a full dateTime.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Dt", GetType(Date), DataType:="date"),
         System.Xml.Serialization.XmlElementAttribute("DtTm", GetType(Date)),
         System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>
        Public Property Item() As Date
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ItemElementName() As ItemChoiceType
            Get
                Return Me.itemElementNameField
            End Get
            Set
                Me.itemElementNameField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBILocalInstrument2 holds a single Cd string. It is the LclInstrm type at the PmtInf level, left
''' Nothing by AddHeader.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBILocalInstrument2

        Private cdField As String

        Public Property Cd() As String
            Get
                Return Me.cdField
            End Get
            Set
                Me.cdField = value
            End Set
        End Property
    End Class

''' <summary>
''' Cd has no Specified companion and is always written, as SEPA when unset.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIServiceLevel1

        Private cdField As CBIServiceLevel1Code

        Public Property Cd() As CBIServiceLevel1Code
            Get
                Return Me.cdField
            End Get
            Set
                Me.cdField = value
            End Set
        End Property
    End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIPaymentTypeInformation1

        ''' <summary>
        ''' instrPrtyField defaults to HIGH, the first member of Priority2Code. It is written only
        ''' when InstrPrtySpecified is True, which AddHeader never sets.
        ''' </summary>
        Private instrPrtyField As Priority2Code

        Private instrPrtyFieldSpecified As Boolean

        Private svcLvlField As CBIServiceLevel1

        Private lclInstrmField As CBILocalInstrument2

        Public Property InstrPrty() As Priority2Code
            Get
                Return Me.instrPrtyField
            End Get
            Set
                Me.instrPrtyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property InstrPrtySpecified() As Boolean
            Get
                Return Me.instrPrtyFieldSpecified
            End Get
            Set
                Me.instrPrtyFieldSpecified = value
            End Set
        End Property

        Public Property SvcLvl() As CBIServiceLevel1
            Get
                Return Me.svcLvlField
            End Get
            Set
                Me.svcLvlField = value
            End Set
        End Property

        Public Property LclInstrm() As CBILocalInstrument2
            Get
                Return Me.lclInstrmField
            End Get
            Set
                Me.lclInstrmField = value
            End Set
        End Property
    End Class

''' <summary>
''' PmtMtd has no Specified companion, so it is always written, as CHK, the first enum member, when
''' unset. BtchBookg and ChrgBr need their Specified flags set to appear. CdtTrfTxInf repeats
''' without a wrapper.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIPaymentInstructionInformation

        Private pmtInfIdField As String

        ''' <summary>
        ''' pmtMtdField holds whichever of CHK, TRF or TRA AddHeader matched. A number outside the
        ''' three members would make Serialize throw.
        ''' </summary>
        Private pmtMtdField As PaymentMethod3Code

        Private btchBookgField As Boolean

        Private btchBookgFieldSpecified As Boolean

        Private pmtTpInfField As CBIPaymentTypeInformation1

        Private reqdExctnDtField As DateAndDateTime2Choice

        Private dbtrField As CBIPartyIdentification4

        Private dbtrAcctField As CBICashAccount2

        Private dbtrAgtField As CBIBranchAndFinancialInstitutionIdentification2

        Private ultmtDbtrField As CBIPartyIdentification2

        Private chrgBrField As CBIChargeBearerTypeCode

        Private chrgBrFieldSpecified As Boolean

        Private chrgsAcctField As CBICashAccount1

        ''' <summary>
        ''' cdtTrfTxInfField is replaced by SaveToXml on each save with a fresh array copied from
        ''' the Bonifici list.
        ''' </summary>
        Private cdtTrfTxInfField() As CBICreditTransferTransactionInformation

        Public Property PmtInfId() As String
            Get
                Return Me.pmtInfIdField
            End Get
            Set
                Me.pmtInfIdField = value
            End Set
        End Property

        Public Property PmtMtd() As PaymentMethod3Code
            Get
                Return Me.pmtMtdField
            End Get
            Set
                Me.pmtMtdField = value
            End Set
        End Property

        Public Property BtchBookg() As Boolean
            Get
                Return Me.btchBookgField
            End Get
            Set
                Me.btchBookgField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property BtchBookgSpecified() As Boolean
            Get
                Return Me.btchBookgFieldSpecified
            End Get
            Set
                Me.btchBookgFieldSpecified = value
            End Set
        End Property

        Public Property PmtTpInf() As CBIPaymentTypeInformation1
            Get
                Return Me.pmtTpInfField
            End Get
            Set
                Me.pmtTpInfField = value
            End Set
        End Property

        Public Property ReqdExctnDt() As DateAndDateTime2Choice
            Get
                Return Me.reqdExctnDtField
            End Get
            Set
                Me.reqdExctnDtField = value
            End Set
        End Property

        Public Property Dbtr() As CBIPartyIdentification4
            Get
                Return Me.dbtrField
            End Get
            Set
                Me.dbtrField = value
            End Set
        End Property

        Public Property DbtrAcct() As CBICashAccount2
            Get
                Return Me.dbtrAcctField
            End Get
            Set
                Me.dbtrAcctField = value
            End Set
        End Property

        Public Property DbtrAgt() As CBIBranchAndFinancialInstitutionIdentification2
            Get
                Return Me.dbtrAgtField
            End Get
            Set
                Me.dbtrAgtField = value
            End Set
        End Property

        Public Property UltmtDbtr() As CBIPartyIdentification2
            Get
                Return Me.ultmtDbtrField
            End Get
            Set
                Me.ultmtDbtrField = value
            End Set
        End Property

        Public Property ChrgBr() As CBIChargeBearerTypeCode
            Get
                Return Me.chrgBrField
            End Get
            Set
                Me.chrgBrField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ChrgBrSpecified() As Boolean
            Get
                Return Me.chrgBrFieldSpecified
            End Get
            Set
                Me.chrgBrFieldSpecified = value
            End Set
        End Property

        Public Property ChrgsAcct() As CBICashAccount1
            Get
                Return Me.chrgsAcctField
            End Get
            Set
                Me.chrgsAcctField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("CdtTrfTxInf")>
        Public Property CdtTrfTxInf() As CBICreditTransferTransactionInformation()
            Get
                Return Me.cdtTrfTxInfField
            End Get
            Set
                Me.cdtTrfTxInfField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIFinancialInstitutionIdentification1 holds only ClrSysMmbId. It is the FinInstnId of the
''' FwdgAgt header type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIFinancialInstitutionIdentification1

        Private clrSysMmbIdField As CBIClearingSystemMemberIdentification1

        Public Property ClrSysMmbId() As CBIClearingSystemMemberIdentification1
            Get
                Return Me.clrSysMmbIdField
            End Get
            Set
                Me.clrSysMmbIdField = value
            End Set
        End Property
    End Class

''' <summary>
''' CBIBranchAndFinancialInstitutionIdentification1 is the FwdgAgt type, which stays Nothing in
''' files built by this class.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Class CBIBranchAndFinancialInstitutionIdentification1

        Private finInstnIdField As CBIFinancialInstitutionIdentification1

        Public Property FinInstnId() As CBIFinancialInstitutionIdentification1
            Get
                Return Me.finInstnIdField
            End Get
            Set
                Me.finInstnIdField = value
            End Set
        End Property
    End Class

''' <summary>
''' Enum members are written by their literal names, so renaming a member changes the file. The
''' first member is the default for any enum field never assigned.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Enum AddressType2Code

        ADDR

        PBOX

        HOME

        BIZZ

        MLTO

        DLVY
    End Enum

''' <summary>
''' CBIChargeBearerTypeCode has SLEV as its only member, so its default is SLEV as well, and any
''' other number in the field would fail at serialization.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Enum CBIChargeBearerTypeCode

        SLEV
    End Enum

''' <summary>
''' CBIChequeType1Code defaults to CCCH, its first member.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Enum CBIChequeType1Code

        CCCH

        BCHQ
    End Enum

''' <summary>
''' CBIRegulatoryReportingType1Code has a single member, DEBT, which is also its default.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Enum CBIRegulatoryReportingType1Code

        DEBT
    End Enum

''' <summary>
''' CBIRemittanceLocationMethod1Code defaults to FAXI. Its three members are written by name.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Enum CBIRemittanceLocationMethod1Code

        FAXI

        EMAL

        SMSM
    End Enum

''' <summary>
''' CBIServiceLevel1Code has five members, but AddHeader maps only the string SEPA to one of them.
''' The others are reachable only by setting SvcLvl.Cd directly.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Enum CBIServiceLevel1Code

        SEPA

        URGP

        FAST

        PGPA

        PGSP
    End Enum

''' <summary>
''' CBISrvInf1 has ESBEN as its only member. It is written only through the SrvInfSpecified flag.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Enum CBISrvInf1

        ESBEN
    End Enum

''' <summary>
''' AnonymousType means this enum has no named schema type of its own, but its member names are
''' written the same way as any other enum.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Enum CBIStructuredRegulatoryReporting1CD

        INF

        SNR

        CVA
    End Enum

''' <summary>
''' CreditDebitCode defaults to CRDT, its first member.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Enum CreditDebitCode

        CRDT

        DBIT
    End Enum

''' <summary>
''' DocumentType3Code has six members and is the Cd branch of CreditorReferenceType1Choice.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Enum DocumentType3Code

        RADM

        RPIN

        FXDR

        DISP

        PUOR

        SCOR
    End Enum

''' <summary>
''' DocumentType6Code has sixteen members and is the Cd branch of ReferredDocumentType3Choice. DISP
''' and PUOR also appear in DocumentType3Code, but the two enums are not interchangeable as choice
''' values.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Enum DocumentType6Code

        MSIN

        CNFA

        DNFA

        CINV

        CREN

        DEBN

        HIRI

        SBIN

        CMCN

        SOAC

        DISP

        BOLD

        VCHR

        AROI

        TSUT

        PUOR
    End Enum

''' <summary>
''' Instruction3Code defaults to CHQB, its first member.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Enum Instruction3Code

        CHQB

        HOLD

        PHOB

        TELB
    End Enum

''' <summary>
''' IncludeInSchema False marks these selector enums: they choose element names and are never
''' written themselves.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01", IncludeInSchema:=False)>
    Public Enum ItemChoiceType

        Dt

        DtTm
    End Enum

''' <summary>
''' The Cd and Prtry member names of this selector enum must match the element names in the
''' XmlElement attributes they drive. Renaming a member makes the XmlSerializer constructor throw
''' InvalidOperationException. The same holds for each ItemChoiceTypeN below.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01", IncludeInSchema:=False)>
    Public Enum ItemChoiceType1

        Cd

        Prtry
    End Enum

''' <summary>
''' ItemChoiceType2 drives CategoryPurpose1Choice. AddCreditTransfer relies on its first member, Cd,
''' being the default.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01", IncludeInSchema:=False)>
    Public Enum ItemChoiceType2

        Cd

        Prtry
    End Enum

''' <summary>
''' ItemChoiceType3 drives Purpose1Choice.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01", IncludeInSchema:=False)>
    Public Enum ItemChoiceType3

        Cd

        Prtry
    End Enum

''' <summary>
''' ItemChoiceType4 drives DocumentLineType1Choice.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01", IncludeInSchema:=False)>
    Public Enum ItemChoiceType4

        Cd

        Prtry
    End Enum

''' <summary>
''' ItemChoiceType5 drives DiscountAmountType1Choice.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01", IncludeInSchema:=False)>
    Public Enum ItemChoiceType5

        Cd

        Prtry
    End Enum

''' <summary>
''' ItemChoiceType6 drives TaxAmountType1Choice.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01", IncludeInSchema:=False)>
    Public Enum ItemChoiceType6

        Cd

        Prtry
    End Enum

''' <summary>
''' ItemChoiceType7 drives OrganisationIdentificationSchemeName1Choice.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01", IncludeInSchema:=False)>
    Public Enum ItemChoiceType7

        Cd

        Prtry
    End Enum

''' <summary>
''' ItemChoiceType8 drives PersonIdentificationSchemeName1Choice.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01", IncludeInSchema:=False)>
    Public Enum ItemChoiceType8

        Cd

        Prtry
    End Enum

''' <summary>
''' ItemChoiceType9 drives GarnishmentType1Choice.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01", IncludeInSchema:=False)>
    Public Enum ItemChoiceType9

        Cd

        Prtry
    End Enum

''' <summary>
''' NamePrefix2Code defaults to DOCT. It appears only through NmPrfxSpecified.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Enum NamePrefix2Code

        DOCT

        MADM

        MISS

        MIST

        MIKS
    End Enum

''' <summary>
''' PaymentMethod3Code lists CHK first, so CHK is the default. AddHeader never relies on that
''' default, because it assigns PmtMtd or throws.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Enum PaymentMethod3Code

        CHK

        TRF

        TRA
    End Enum

''' <summary>
''' PreferredContactMethod1Code defaults to LETT. It appears only through PrefrdMtdSpecified.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Enum PreferredContactMethod1Code

        LETT

        MAIL

        PHON

        FAXX

        CELL
    End Enum

''' <summary>
''' Priority2Code has two members, and HIGH is the default.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Enum Priority2Code

        HIGH

        NORM
    End Enum

''' <summary>
''' TaxRecordPeriod1Code has eighteen members, MM01 to MM12, QTR1 to QTR4, HLF1 and HLF2, with MM01
''' as the default.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:CBI:xsd:CBIPaymentRequest.00.04.01")>
    Public Enum TaxRecordPeriod1Code

        MM01

        MM02

        MM03

        MM04

        MM05

        MM06

        MM07

        MM08

        MM09

        MM10

        MM11

        MM12

        QTR1

        QTR2

        QTR3

        QTR4

        HLF1

        HLF2
    End Enum

End Class
End Namespace
