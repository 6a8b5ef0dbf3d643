/*
 * Accumulates field-change entries for one symbol so they can reach the client in one
 * OnMultiFieldChange call. Add appends an entry, InsertFront places another event's entries ahead
 * of this one's, and Send delivers the filled part of the array and then resets the count to zero.
 * All three take the same ReaderWriterLock, waiting without a time limit.
 */
using System;
using System.Runtime;
using EldeLin;

internal class EventMultiFieldChange : EventBase
{
    #region "Variables"

    /// <summary>
    /// Counts the filled slots in matFieldChanges; the array can be longer than this.
    /// </summary>
    private int mnNumFieldChanges;
    private t_RTFieldChange[] matFieldChanges;
    private System.Threading.ReaderWriterLock mlockFieldChanges;

    #endregion
    #region "Methods"
    public EventMultiFieldChange(ushort priority, uint sequenceNumber, 
        int nSymbolHandle)
        : base(priority, sequenceNumber, nSymbolHandle)
    {
        matFieldChanges = new t_RTFieldChange[1];
        mnNumFieldChanges = 0;
        mlockFieldChanges = new System.Threading.ReaderWriterLock();
    }

    public void Add(short nNumFields, 
        enuField[] anFields, object[] aoValues, bool bCorrection)
    {
        mlockFieldChanges.AcquireWriterLock(-1);
        try
        {
            // Capacity starts at 1 and grows 16 beyond the count, so the second Add resizes to 17
            // slots.
            if (mnNumFieldChanges >= matFieldChanges.Length)
            {
                System.Array.Resize<t_RTFieldChange>(
                    ref matFieldChanges, mnNumFieldChanges + 16);
            }
            matFieldChanges[mnNumFieldChanges].nNumFields = nNumFields;
            matFieldChanges[mnNumFieldChanges].anFields = anFields;
            matFieldChanges[mnNumFieldChanges].aoValues = aoValues;
            matFieldChanges[mnNumFieldChanges].bCorrection = bCorrection;
            mnNumFieldChanges += 1;
        }
        finally
        {
            mlockFieldChanges.ReleaseWriterLock();
        }
    }

    public void InsertFront(EventMultiFieldChange multiFieldEvent)
    {
        mlockFieldChanges.AcquireWriterLock(-1);
        try
        {
            // Sized to the exact combined count, so the next Add has to grow the array again.
            System.Array.Resize<t_RTFieldChange>(
                ref matFieldChanges, mnNumFieldChanges + multiFieldEvent.mnNumFieldChanges);

            // Existing entries shift right first, then the other event's entries fill the front;
            // with 2 here and 3 there, indices 0–2 receive theirs and 3–4 hold ours. Array.Copy
            // handles the overlapping move correctly.
            System.Array.Copy(matFieldChanges, 0, 
                matFieldChanges, multiFieldEvent.mnNumFieldChanges, mnNumFieldChanges);

            System.Array.Copy(multiFieldEvent.matFieldChanges, 0, matFieldChanges, 0, 
                multiFieldEvent.mnNumFieldChanges);

            mnNumFieldChanges += multiFieldEvent.mnNumFieldChanges;
        }
        finally
        {
            mlockFieldChanges.ReleaseWriterLock();
        }
    }

    public override void Send(EldeLin.IRTManagerEvents oClient)
    {
        mlockFieldChanges.AcquireReaderLock(-1);
        try
        {
            oClient.OnMultiFieldChange(mnSymbolHandle,
                mnNumFieldChanges, matFieldChanges);
        }
        finally
        {
            // Resetting in finally empties the batch even if the client's callback throws.
            mnNumFieldChanges = 0;
            mlockFieldChanges.ReleaseReaderLock();
        }
    }
    #endregion
}
