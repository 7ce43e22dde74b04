' Builds an import document of journal vouchers as XML text by hand rather than through
' XmlSerializer. The caller fills JournalVouchers with vouchers, each holding journal entries with
' their lines and user fields, and then calls SerializeAsXml, which writes one BO block per
' voucher inside a single BOM root. Every entry and line value goes through
' XmlHelper.SerializeElement, so formatting, escaping and omission of empty values follow its
' rules. Entries and lines are linked only by ExposedTransNumber, which serialization assigns:
' entries are numbered from 1 within each voucher, and each line copies the number of its entry.
Imports System.Text
Imports System.Collections.Generic

Namespace XmlStructure

    Public Class JournalVouchersStructure

        Public Sub New()
            JournalVouchers = New List(Of JournalVoucher)
        End Sub

        Public Property JournalVouchers As IList(Of JournalVoucher)

        ''' <summary>
        ''' The declaration names UTF-8, but the result is a .NET string, so whoever writes it out
        ''' must encode it as UTF-8 for the declaration to hold.
        ''' </summary>
        Public Function SerializeAsXml() As String
            Dim bld As New System.Text.StringBuilder
            bld.AppendLine("<?xml version=""1.0"" encoding=""UTF-8"" ?>")
            bld.AppendLine("<BOM>")
            ' An empty list still yields a well-formed document with an empty BOM element.
            For Each jov In JournalVouchers
                SerializeJournalVoucherAsXml(jov, bld)
            Next
            bld.AppendLine("</BOM>")
            Return bld.ToString
        End Function
        ''' <summary>
        ''' Writes one BO block in a fixed order: the administrative header, an empty voucher row,
        ''' all entries, all lines of all entries flattened into one section, and then two empty
        ''' trailing sections.
        ''' </summary>
        Private Sub SerializeJournalVoucherAsXml(ByVal jov As JournalVoucher, ByVal bld As StringBuilder)
            bld.AppendLine("    <BO>")
            bld.AppendLine("        <AdmInfo>")
            ' These header values are constants that no voucher property changes.
            bld.AppendLine("            <Object>28</Object>")
            bld.AppendLine("            <Version>2</Version>")
            bld.AppendLine("        </AdmInfo>")
            bld.AppendLine("        <JournalVouchers>")
            bld.AppendLine("            <row></row>")
            bld.AppendLine("        </JournalVouchers>")
            bld.AppendLine("        <JournalEntries>")
            ' The counter is local to this call, so numbering restarts at 1 for each voucher; e.g.
            ' a voucher with three entries numbers them 1, 2 and 3, and the next voucher starts
            ' again at 1. The numbers are written back onto the entries, overwriting what they
            ' held.
            Dim exposedTransNumber As Integer = 1
            For Each je In jov.JournalEntries
                je.ExposedTransNumber = exposedTransNumber
                SerializeJournalEntryAsXml(je, bld)
                exposedTransNumber += 1
            Next
            bld.AppendLine("        </JournalEntries>")
            ' Must run after the entries loop because it copies each entry's freshly assigned
            ' number onto its lines, e.g. every line of the second entry is written with
            ' ExposedTransNumber 2, replacing any number set earlier by AddLine.
            bld.AppendLine("        <JournalEntries_Lines>")
            For Each je In jov.JournalEntries
                For Each ll In je.Lines
                    ll.ExposedTransNumber = je.ExposedTransNumber
                    SerializeJournalLineEntryAsXml(ll, bld)
                Next
            Next
            bld.AppendLine("        </JournalEntries_Lines>")
            bld.AppendLine("        <PrimaryFormItems></PrimaryFormItems>")
            bld.AppendLine("        <WithholdingTaxData></WithholdingTaxData>")
            bld.AppendLine("    </BO>")
        End Sub

        ''' <summary>
        ''' Dates, Series and ExposedTransNumber are always written, even when empty or zero; Memo
        ''' is left out when it is Nothing or whitespace. User fields are left out when their value
        ''' is Nothing and are otherwise formatted by their recorded data type.
        ''' </summary>
        Private Sub SerializeJournalEntryAsXml(ByVal je As JournalEntry, ByVal bld As StringBuilder)
            bld.AppendLine("            <row>")
            ' A date left at its default value is written as an empty element, because
            ' XmlHelper.SerializeDate returns an empty string for it.
            XmlStructure.XmlHelper.SerializeElement("               ", "ReferenceDate", je.ReferenceDate, False, bld)
            XmlStructure.XmlHelper.SerializeElement("               ", "DueDate", je.DueDate, False, bld)
            XmlStructure.XmlHelper.SerializeElement("               ", "TaxDate", je.TaxDate, False, bld)
            XmlStructure.XmlHelper.SerializeElement("               ", "VatDate", je.VatDate, False, bld)
            XmlStructure.XmlHelper.SerializeElement("               ", "Series", je.Series, False, bld)
            XmlStructure.XmlHelper.SerializeElement("               ", "Memo", je.Memo, True, bld)
            XmlStructure.XmlHelper.SerializeElement("               ", "ExposedTransNumber", je.ExposedTransNumber, False, bld)
            For Each Field In je.UserFields
                XmlStructure.XmlHelper.SerializeElement("               ", Field.FieldID, Field.Value, Field.DataType, True, bld)
            Next
            bld.AppendLine("            </row>")
        End Sub

        ''' <summary>
        ''' Credit and Debit are always written, so a debit-only line still carries a Credit element
        ''' holding 0; text fields and BPLID are omitted when empty or unset.
        ''' </summary>
        Private Sub SerializeJournalLineEntryAsXml(ByVal line As JournalEntryLine, ByVal bld As StringBuilder)
            bld.AppendLine("            <row>")
            XmlStructure.XmlHelper.SerializeElement("               ", "AccountCode", line.AccountCode, False, bld)
            XmlStructure.XmlHelper.SerializeElement("               ", "Credit", line.Credit, False, bld)
            XmlStructure.XmlHelper.SerializeElement("               ", "Debit", line.Debit, False, bld)
            XmlStructure.XmlHelper.SerializeElement("               ", "LineMemo", line.LineMemo, True, bld)
            XmlStructure.XmlHelper.SerializeElement("               ", "ProjectCode", line.ProjectCode, True, bld)
            XmlStructure.XmlHelper.SerializeElement("               ", "Reference1", line.Reference1, True, bld)
            XmlStructure.XmlHelper.SerializeElement("               ", "CostingCode", line.CostingCode, True, bld)
            XmlStructure.XmlHelper.SerializeElement("               ", "CostingCode2", line.CostingCode2, True, bld)
            XmlStructure.XmlHelper.SerializeElement("               ", "CostingCode3", line.CostingCode3, True, bld)
            XmlStructure.XmlHelper.SerializeElement("               ", "CostingCode4", line.CostingCode4, True, bld)
            XmlStructure.XmlHelper.SerializeElement("               ", "CostingCode5", line.CostingCode5, True, bld)
            XmlStructure.XmlHelper.SerializeElement("               ", "BPLID", line.BPLID, True, bld)
            XmlStructure.XmlHelper.SerializeElement("               ", "ExposedTransNumber", line.ExposedTransNumber, False, bld)
            For Each Field In line.UserFields
                XmlStructure.XmlHelper.SerializeElement("               ", Field.FieldID, Field.Value, Field.DataType, True, bld)
            Next
            bld.AppendLine("            </row>")
        End Sub

        ''' <summary>
        ''' Groups the entries that are written into one BO block.
        ''' </summary>
        Public Class JournalVoucher
            Public Sub New()
                JournalEntries = New List(Of JournalEntry)
            End Sub
            Public Property JournalEntries As IList(Of JournalEntry)
        End Class

        Public Class JournalEntry

            Public Sub New()
                Lines = New List(Of JournalEntryLine)
                UserFields = New UserFieldCollection
            End Sub

            Public Property ReferenceDate As Date
            Public Property DueDate As Date
            Public Property TaxDate As Date
            Public Property VatDate As Date
            Public Property Series As Integer
            Public Property Memo As String
            ''' <summary>
            ''' Friend, so only code in this assembly sets it; SerializeJournalVoucherAsXml assigns
            ''' it during serialization.
            ''' </summary>
            Friend Property ExposedTransNumber As Integer

            Public Property Lines As IList(Of JournalEntryLine)

            Public Property UserFields As UserFieldCollection

            ''' <summary>
            ''' Copies the entry's current ExposedTransNumber, which serialization later replaces.
            ''' The cast requires Lines to still be the List created by the constructor; any other
            ''' IList makes it throw InvalidCastException.
            ''' </summary>
            Public Sub AddLine(line As JournalEntryLine)
                line.ExposedTransNumber = ExposedTransNumber
                CType(Lines, List(Of JournalEntryLine)).Add(line)
            End Sub

        End Class

        Public Class JournalEntryLine

            Public Sub New()
                UserFields = New UserFieldCollection
            End Sub

            Public Property AccountCode As String
            Public Property Credit As Decimal
            Public Property Debit As Decimal
            Public Property LineMemo As String
            Public Property ProjectCode As String
            Public Property Reference1 As String
            Public Property CostingCode As String
            Public Property CostingCode2 As String
            Public Property CostingCode3 As String
            Public Property CostingCode4 As String
            Public Property CostingCode5 As String
            ''' <summary>
            ''' Nullable so that, when it is unset, the BPLID element is left out instead of being
            ''' written as 0.
            ''' </summary>
            Public Property BPLID As Integer?
            Friend Property ExposedTransNumber As Integer


            Public Property UserFields As UserFieldCollection

        End Class

    End Class

End Namespace
