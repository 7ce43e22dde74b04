// Stand-in for the ERP's data API (SAPbobsCOM): a VAT group (table OVTG) and its rate lines (VTG1).
namespace SAPbobsCOM
{
    public interface VatGroups
    {
        string Code { get; set; }
        string Name { get; set; }
        double NonDeduct { get; set; }
        VatGroups_Lines VatGroups_Lines { get; }
    }

    public interface VatGroups_Lines
    {
        double Rate { get; set; }
    }
}
