// Stand-in for the ERP client's UI API (SAPbouiCOM): the client's menus. The client's own menus come from
// forms/menus.xml (the menu XML of LoadBatchActions); a client menu that opens one of its forms names it (form="...").
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace SAPbouiCOM
{
    public class Menus : IEnumerable
    {
        internal readonly List<MenuItem> List = new List<MenuItem>();
        readonly MenuItem father;
        internal Menus(MenuItem father) { this.father = father; }

        internal static Menus Host()
        {
            var root = new Menus(null);
            FormXml.LoadMenus(root, StandIn.Resource("menus.xml"));
            return root;
        }

        internal IEnumerable<MenuItem> All() => List.SelectMany(m => new[] { m }.Concat(m.SubMenus.All()));

        public int Count => List.Count;

        /// <summary>A menu by unique ID, anywhere below this one (the application's Menus: anywhere), or by position.</summary>
        public MenuItem Item(object Index)
        {
            if (Index is string uid) return All().FirstOrDefault(m => m.UID == uid) ?? throw new COMException("Menu - Not found (" + uid + ")", -7030);
            return List[Convert.ToInt32(Index)];
        }

        public bool Exists(string MenuUID) => All().Any(m => m.UID == MenuUID);

        public MenuItem Add(string UniqueID, string String, BoMenuType Type, int Position)
        {
            if (StandIn.Application?.Menus.Exists(UniqueID) == true) throw new COMException("Menu - Already exists (" + UniqueID + ")", -7031);
            var m = new MenuItem(UniqueID, String, Type);
            List.Insert(Math.Max(0, Math.Min(Position, List.Count)), m);
            return m;
        }

        /// <summary>Removes the menu (and what is under it) wherever it is below this one.</summary>
        public void RemoveEx(string MenuUID)
        {
            if (List.RemoveAll(m => m.UID == MenuUID) > 0) return;
            foreach (var m in List) if (m.SubMenus.Exists(MenuUID)) { m.SubMenus.RemoveEx(MenuUID); return; }
            throw new COMException("Menu - Not found (" + MenuUID + ")", -7030);
        }

        public IEnumerator GetEnumerator() => List.ToList().GetEnumerator();
    }

    public class MenuItem
    {
        internal MenuItem(string uid, string s, BoMenuType t) { UID = uid; String = s; Type = t; SubMenus = new Menus(this); }
        public string UID { get; }
        public string String { get; set; }
        public BoMenuType Type { get; }
        public bool Enabled { get; set; } = true;
        public string Image { get; set; } = "";
        public Menus SubMenus { get; }
        /// <summary>The client's form this client menu opens ("" for the add-on's menus and the client's commands).</summary>
        internal string OpensForm = "";
    }
}
