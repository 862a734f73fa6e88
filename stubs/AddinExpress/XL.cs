// Stands in for Add-in Express's AddinExpress.XL namespace: the Excel task pane and its
// manager. The host (stubs/Excel) creates the panes, places them and raises their events.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows.Forms;

namespace AddinExpress.XL
{
    public class ADXAfterTaskPaneShowEventArgs : EventArgs { }

    public class ADXAfterTaskPaneHideEventArgs : EventArgs { }

    public class ADXCloseButtonClickEventArgs : EventArgs { }

    public class ADXExcelTaskPane : Form
    {
        public event EventHandler<ADXAfterTaskPaneShowEventArgs> ADXAfterTaskPaneShow;
        public event EventHandler<ADXAfterTaskPaneHideEventArgs> ADXAfterTaskPaneHide;
        public event EventHandler<ADXCloseButtonClickEventArgs> ADXCloseButtonClick;

        public void RaiseADXAfterTaskPaneShow(ADXAfterTaskPaneShowEventArgs e)
        {
            ADXAfterTaskPaneShow?.Invoke(this, e);
        }

        public void RaiseADXAfterTaskPaneHide(ADXAfterTaskPaneHideEventArgs e)
        {
            ADXAfterTaskPaneHide?.Invoke(this, e);
        }

        public void RaiseADXCloseButtonClick(ADXCloseButtonClickEventArgs e)
        {
            ADXCloseButtonClick?.Invoke(this, e);
        }
    }

    public enum ADXExcelTaskPanePosition { Left, Top, Right, Bottom }

    public class ADXExcelTaskPanesManager : Component
    {
        public ADXExcelTaskPanesCollection Items { get; } = new ADXExcelTaskPanesCollection();
    }

    public class ADXExcelTaskPanesCollection : Collection<ADXExcelTaskPanesCollectionItem>
    {
        public ADXExcelTaskPanesCollectionItem Add()
        {
            var item = new ADXExcelTaskPanesCollectionItem();
            Add(item);
            return item;
        }
    }

    public class ADXExcelTaskPanesCollectionItem
    {
        ADXExcelTaskPanePosition position;

        /// <summary>
        /// Full name of the pane's type in the add-in assembly, e.g. "GeodesiX.Map".
        /// </summary>
        public string TaskPaneClassName { get; set; }

        public ADXExcelTaskPanePosition Position
        {
            get { return position; }
            set
            {
                position = value;
                PositionChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public event EventHandler PositionChanged;

        /// <summary>
        /// The pane the host created from TaskPaneClassName after startup.
        /// </summary>
        public ADXExcelTaskPane TaskPaneInstance { get; set; }
    }
}
