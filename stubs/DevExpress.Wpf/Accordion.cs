// Stand-in for DevExpress.Xpf.Accordion (DevExpress WPF, not served by any registry): the accordion
// navigation list, built on WPF's TreeView. As in DevExpress, AccordionItem derives from
// TreeViewItem, so clicking an item selects it and raises its Selected event.
using System.Windows.Controls;

namespace DevExpress.Xpf.Accordion;

public class AccordionControl : TreeView
{
}

public class AccordionItem : TreeViewItem
{
}
