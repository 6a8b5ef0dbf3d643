/*
 * Holds one batch of price-bar records for a symbol and delivers it in a single OnDataChange call.
 * The constructor converts the incoming numeric timestamps into DateTime values. It keeps the
 * price, volume and open-interest arrays as passed, so Send hands the client the same array
 * objects the producer supplied.
 */
using System;
using EldeLin;

internal class EventDataChange : EventBase
{
    #region "Variables"

    private enuPeriodicity mnPeriodicity;
    private short mnCompression;
    private int mnNumRecs;
    private DateTime[] madDateTime;
    private float[] mafOpen;
    private float[] mafHigh;
    private float[] mafLow;
    private float[] mafClose;
    private float[] mafVolume;
    private float[] mafOpenInt;
    private bool mbEndOfData;
    private bool mbCorrection;

    #endregion
    #region "Methods"

    public EventDataChange(ushort priority, uint sequenceNumber, 
        int nSymbolHandle, enuPeriodicity nPeriodicity, short nCompression, 
        int nNumRecs, double[] adDateTime, 
        float[] afOpen, float[] afHigh, float[] afLow, float[] afClose, 
        float[] afVolume, float[] afOpenInt, bool bEndOfData, bool bCorrection)
        : base(priority, sequenceNumber, nSymbolHandle)
    {
        mnPeriodicity = nPeriodicity;
        mnCompression = nCompression;
        mnNumRecs = nNumRecs;
        // The date array is sized by nNumRecs, not by adDateTime.Length, so adDateTime must hold
        // at least nNumRecs entries or the loop throws IndexOutOfRangeException.
        madDateTime = new DateTime[nNumRecs];
        for (int n = 0; n < nNumRecs; n++)
        {
            // Each value is an OLE Automation date, a day count with the time as a fraction, so
            // 1.5 becomes noon on the second day of that epoch.
            madDateTime[n] = DateTime.FromOADate(adDateTime[n]);
        }
        // These assignments copy array references only, so later changes by the producer to these
        // arrays show up in what Send delivers.
        mafOpen = afOpen;
        mafHigh = afHigh;
        mafLow = afLow;
        mafClose = afClose;
        mafVolume = afVolume;
        mafOpenInt = afOpenInt;
        mbEndOfData = bEndOfData;
        mbCorrection = bCorrection;
    }

    public override void Send(EldeLin.IRTManagerEvents oClient)
    {
        oClient.OnDataChange(
            mnSymbolHandle, mnPeriodicity, mnCompression, mnNumRecs, 
            madDateTime, mafOpen, mafHigh, mafLow, mafClose, mafVolume, mafOpenInt, 
            mbEndOfData, mbCorrection);
    }
    #endregion
}
