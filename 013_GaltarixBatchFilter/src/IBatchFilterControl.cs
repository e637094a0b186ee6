/*
 * Sets out the COM contract of the batch filter control. The host calls the dual interface to load
 * criteria XML, supply status, queue, batch field and batch class lists, set layout and colors,
 * and read back the XML, flags and load error state. The dispatch-only events interface carries
 * button clicks, filter changes and requests for batch field values from the control back to the
 * host.
 */
using System.Runtime.InteropServices;

namespace Galtarix.BatchFilter
{

    [Guid("F48B6D75-56E2-4880-B666-4B547AD2F3F8")]
    [InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)]
    public interface IBatchFilterControl
    {
        /// <summary>
        /// Late-bound COM clients bind to these DispId numbers, so changing any of them breaks
        /// existing callers.
        /// </summary>
        [DispId(11)]
        void Initialize(string filterCriteriaXML, bool bBatchFieldsAllowed, bool bQueueAllowed);

        [DispId(13)]
        string GetFilterCriteriaXML();

        [DispId(14)]
        bool GetFilteringEnabled();

        [DispId(15)]
        bool GetFilteringOnBatchFields();

        [DispId(16)]
        void SetBatchFieldsAllowed(bool bAllowed);

        [DispId(17)]
        void SetStatusItems(int[] keys, string[] values);

        [DispId(18)]
        void SetQueueItems(int[] keys, string[] values);

        [DispId(19)]
        void SetBatchFieldNameItems(string[] names);

        [DispId(20)]
        void SetBatchClassNameItems(string[] names);

        [DispId(21)]
        void SetBatchFieldValues(string[] values);

        [DispId(40)]
        void SetSize(int width, int height);

        [DispId(41)]
        void SetBackgroundColor(int color);

        [DispId(42)]
        void SetForegroundColor(int color);

        [DispId(50)]
        void SetDisplayLayout(int layoutNumber);

        [DispId(60)]
        bool GetErrorLoadingCriteria();

        [DispId(61)]
        bool HandleScrollKeys(int nKeyCode);


        [DispId(62)]
        void SetDefautFocus();

        [DispId(63)]
        void AdjustFilterRowsLayout();
    }

    /// <summary>
    /// Dispatch-only, so the host receives each event through IDispatch using the DispIds below.
    /// </summary>
    [Guid("25DB3F04-48DF-478A-A5C4-0CC13D33C576"),
    InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IBatchFilterControlEvents
    {
        [DispId(1)]
        void ApplyButtonClicked();

        [DispId(2)]
        void OKButtonClicked();

        [DispId(3)]
        void CancelButtonClicked();

        [DispId(4)]
        void HelpButtonClicked(int ID);

        /// <summary>
        /// This event returns nothing, so any values for the named field can only reach the control
        /// through another call.
        /// </summary>
        [DispId(5)]
        void GetBatchFieldValues(string batchFieldName);

        [DispId(6)]
        void FilterChanged();
    }
}
