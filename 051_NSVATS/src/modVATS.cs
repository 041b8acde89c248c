/*
 * Computes the True Strength Index from bar-to-bar close changes. The changes and their absolute
 * values are each smoothed twice with exponential moving averages, first over nP1 periods and then
 * over nP2, and their ratio is scaled by 100. Callers receive one value per record in oDP.
 */
using CallaRo;
using System;


namespace NSVATS
{
    public sealed class modVATS
    {
        public static bool TrueStrengthIndex(CNSDPBase oDP, int nP1, int nP2, CIndicatorLibBase oIndicators, ref float[] afTSI)
        {

            //declare variables
            bool bSuccess;

            //declare locals
            int i;
            float[] afMomentum, afMomAbs, afEMAmom, afEMAmomabs, afEMAEMAmom, afEMAEMAmomabs;

            //resize arrays to total records
            afMomentum = new float[oDP.NumRec];
            afMomAbs = new float[oDP.NumRec];
            afEMAmom = new float[oDP.NumRec];
            afEMAmomabs = new float[oDP.NumRec];
            afEMAEMAmom = new float[oDP.NumRec];
            afEMAEMAmomabs = new float[oDP.NumRec];

            // afTSI is replaced with a fresh array before any step can fail, so a false return
            // still leaves the caller a zero-filled array.
            afTSI = new float[oDP.NumRec];



            //calculate momentum and absolute momentum
            for (i = 1; i < oDP.NumRec; ++i)
            {
                //momentum equals current close less previous close
                afMomentum[i] = oDP.get_Close(i) - oDP.get_Close(i - 1);

                //set the absolute value to the previous variable
                afMomAbs[i] = Math.Abs(afMomentum[i]);

            }

            //calculate first smoothings
            bSuccess = oIndicators.indExpMovAvg(0, oDP.NumRec, ref afMomentum, nP1, ref afEMAmom);
            // A failure from any of the four smoothing calls stops the calculation and returns
            // false.
            if (bSuccess == false)
            {
                return false;
            }

            bSuccess = oIndicators.indExpMovAvg(0, oDP.NumRec, ref afEMAmom, nP2, ref afEMAEMAmom);
            if (bSuccess == false)
            {
                return false;
            }

            bSuccess = oIndicators.indExpMovAvg(0, oDP.NumRec, ref afMomAbs, nP1, ref afEMAmomabs);
            if (bSuccess == false)
            {
                return false;
            }

            bSuccess = oIndicators.indExpMovAvg(0, oDP.NumRec, ref afEMAmomabs, nP2, ref afEMAEMAmomabs);
            if (bSuccess == false)
            {
                return false;
            }

            //calculate tsi
            for (i = 1; i < oDP.NumRec; ++i)
            {
                // Record 0 and any bar whose double-smoothed absolute momentum is not positive
                // stay at 0, which avoids dividing by zero. Example: a smoothed momentum of 2 over
                // a smoothed absolute momentum of 4 gives 50.
                if (afEMAEMAmomabs[i] > 0)
                    afTSI[i] = 100f * afEMAEMAmom[i] / afEMAEMAmomabs[i];
            }

            return true;
        }
    }
}
