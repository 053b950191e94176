using SolidWorks.Interop.sldworks;
using Microsoft.VisualBasic;

namespace RalvoDor
{
    public partial class CLockCheck
    {
        /// <summary>
        /// Counts the active part's cavities against MaxCavityCount: up to the limit passes, or,
        /// with LessThanOnly, only below it (room for one more). A refusal shows the localized
        /// cavity-limit notice under the given title.
        /// </summary>
        private bool CheckCavityLimit(ref SldWorks SWAppObj, string MsgTitle, bool LessThanOnly)
        {
            SWApp = SWAppObj;
            ModelDoc2 oModel = (ModelDoc2)SWAppObj.ActiveDoc;
            int cavityCount = oModel == null ? 0 : GetCavityCount(ref oModel);
            bool bResult = LessThanOnly ? cavityCount < MaxCavityCount : cavityCount <= MaxCavityCount;
            if (!bResult)
            {
                Interaction.MsgBox(oResManager.GetString("EvaluationVersionCavityLimit"), Constants.vbInformation, MsgTitle);
            }
            return bResult;
        }
    }
}
