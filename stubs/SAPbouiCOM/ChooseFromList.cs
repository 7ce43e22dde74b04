// Stand-in for the ERP client's UI API (SAPbouiCOM): a form's choose-from-lists. The client shows the rows of the
// object's table that meet the list's conditions (Host.OpenChooseFromList) and reports the chosen ones.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace SAPbouiCOM
{
    public class ChooseFromLists : IEnumerable
    {
        readonly List<ChooseFromList> list = new List<ChooseFromList>();
        public int Count => list.Count;

        public ChooseFromList Add(ChooseFromListCreationParams creationPackage)
        {
            if (list.Any(c => c.UniqueID == creationPackage.UniqueID)) throw new COMException("Choose from list already exists (" + creationPackage.UniqueID + ")", -7040);
            var c = new ChooseFromList { UniqueID = creationPackage.UniqueID, ObjectType = creationPackage.ObjectType, MultiSelection = creationPackage.MultiSelection };
            list.Add(c);
            return c;
        }

        public ChooseFromList Item(object Index) =>
            Index is string s ? list.FirstOrDefault(c => c.UniqueID == s) ?? throw new COMException("Choose from list not found (" + s + ")", -7041) : list[Convert.ToInt32(Index)];

        public IEnumerator GetEnumerator() => list.ToList().GetEnumerator();
    }

    public class ChooseFromListCreationParams
    {
        public string UniqueID { get; set; } = "";
        public string ObjectType { get; set; } = "";
        public bool MultiSelection { get; set; }
    }

    public class ChooseFromList
    {
        Conditions conditions = new Conditions();
        public string UniqueID { get; internal set; } = "";
        public string ObjectType { get; internal set; } = "";
        public bool MultiSelection { get; set; }

        /// <summary>A copy of the list's conditions (they apply once given back with SetConditions).</summary>
        public Conditions GetConditions() => conditions.Copy();
        public void SetConditions(Conditions Conditions = null) => conditions = Conditions?.Copy() ?? new Conditions();
        internal Conditions Current => conditions;
    }
}
