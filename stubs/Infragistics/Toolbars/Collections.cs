// Stand-in for the Infragistics tools and toolbars collections of the toolbars manager, toolbars, menus and ribbon groups.
using System;
using System.Collections;
using System.Collections.Generic;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinToolbars
{
    public class ToolEnumerator : IEnumerator<ToolBase>
    {
        private readonly ToolBase[] tools;
        private int index = -1;

        internal ToolEnumerator(ToolBase[] tools) { this.tools = tools; }

        public ToolBase Current { get { return tools[index]; } }
        object IEnumerator.Current { get { return Current; } }
        public bool MoveNext() { return ++index < tools.Length; }
        public void Reset() { index = -1; }
        public void Dispose() { }
    }

    /// <summary>Tools keyed by their key; the owner is the manager (root tools), a toolbar, a menu or a ribbon group.</summary>
    public abstract class ToolsCollectionBase : KeyedList<ToolBase>
    {
        internal UltraToolbarsManager manager;
        internal readonly object owner;

        internal ToolsCollectionBase(object owner, UltraToolbarsManager manager) { this.owner = owner; this.manager = manager; }

        internal void SetManager(UltraToolbarsManager newManager)
        {
            manager = newManager;
            foreach (ToolBase tool in List) tool.Attach(manager, owner);
        }

        /// <summary>Places an instance of the manager's root tool <paramref name="key"/> at the end.</summary>
        public ToolBase AddTool(string key) { return InsertTool(List.Count, key); }

        /// <summary>Places an instance of the manager's root tool <paramref name="key"/> at <paramref name="index"/>.</summary>
        public ToolBase InsertTool(int index, string key)
        {
            if (manager == null) throw new InvalidOperationException("The collection belongs to no toolbars manager.");
            ToolBase root = manager.Tools[key];
            ToolBase instance = root.CreateInstance();
            Insert(index, instance);
            return instance;
        }

        public new ToolEnumerator GetEnumerator() { return new ToolEnumerator(List.ToArray()); }

        protected override void OnAdded(ToolBase item) { item.Attach(manager, owner); }

        protected override void OnRemoved(ToolBase item)
        {
            foreach (var shown in item.items) shown.Dispose();
            item.items.Clear();
        }

        protected override void OnChanged() { if (manager != null) manager.OnToolsChanged(owner); }
    }

    public class ToolsCollection : ToolsCollectionBase
    {
        internal ToolsCollection(object owner) : base(owner, null) { }
        internal ToolsCollection(object owner, UltraToolbarsManager manager) : base(owner, manager) { }
    }

    public class RootToolsCollection : ToolsCollectionBase
    {
        internal RootToolsCollection(UltraToolbarsManager manager) : base(manager, manager) { }
    }

    public class ToolbarsCollection : KeyedList<UltraToolbar>
    {
        private readonly UltraToolbarsManager manager;

        internal ToolbarsCollection(UltraToolbarsManager manager) { this.manager = manager; }

        public new ToolbarEnumerator GetEnumerator() { return new ToolbarEnumerator(List.ToArray()); }

        protected override void OnAdded(UltraToolbar item) { item.Attach(manager); }
        protected override void OnRemoved(UltraToolbar item) { item.Detach(); }
        protected override void OnChanged() { manager.OnToolbarsChanged(); }

        public class ToolbarEnumerator : IEnumerator<UltraToolbar>
        {
            private readonly UltraToolbar[] toolbars;
            private int index = -1;

            internal ToolbarEnumerator(UltraToolbar[] toolbars) { this.toolbars = toolbars; }

            public UltraToolbar Current { get { return toolbars[index]; } }
            object IEnumerator.Current { get { return Current; } }
            public bool MoveNext() { return ++index < toolbars.Length; }
            public void Reset() { index = -1; }
            public void Dispose() { }
        }
    }

    public class OptionSet : KeyedSubObjectBase
    {
        public OptionSet() { }
        public OptionSet(string key) { Key = key; }
        public OptionSet(string key, bool allowAllUp) { Key = key; AllowAllUp = allowAllUp; }

        public bool AllowAllUp { get; set; } = true;
    }

    public class OptionSetCollection : KeyedList<OptionSet>
    {
        public OptionSet Add(string key) { var set = new OptionSet(key); Add(set); return set; }
        public OptionSet Add(string key, bool allowAllUp) { var set = new OptionSet(key, allowAllUp); Add(set); return set; }
    }
}
