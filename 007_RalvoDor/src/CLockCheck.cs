/*
 * Decides whether a caller may use a feature, given an access level passed in by reference, and
 * shows an evaluation notice when access is refused outright. CheckAccess is the single entry
 * point: it maps the level to a private check, and both cavity-limit levels go to CheckCavityLimit
 * with a flag that picks the less-than-only variant. GetCavityCount walks a part's feature tree
 * and counts cavity-like features. It reads attribute sub-features and, for hole-wizard features,
 * the stored cavity-structure string that GetStoredVirtualCavAttribute fetches. The constructor
 * creates the resource manager that supplies the localized message text, so it exists before any
 * refusal message is shown.
 */
using System;
using SolidWorks.Interop.sldworks;
using SolidWorks.Interop.swconst;
using Microsoft.VisualBasic;
using VestLocalization;
using VESTCavityStructure985;
using Attribute = SolidWorks.Interop.sldworks.Attribute;

namespace RalvoDor
{
    [System.Runtime.InteropServices.ProgId("CLockCheck_NET.CLockCheck")]
    public partial class CLockCheck
    {

        /// <summary>
        /// Access levels understood by CheckAccess; the numeric values matter because two extra
        /// names share a value with another member.
        /// </summary>
        public enum AccessType
        {
            FullAccess = 1,
            NoAccess = 2,
            CavityLimit = 3,
            CavityLimitLessThanOnly = 4,
            /// <summary>
            /// AccType_CREATE and ctCreateSlot are aliases with the value 3, so CheckAccess treats
            /// either exactly like CavityLimit and runs the cavity check without the less-than-only
            /// flag.
            /// </summary>
            AccType_CREATE = CavityLimit,
            ctCreateSlot = CavityLimit,
        }

        private const short MaxCavityCount = 10;
        /// <summary>
        /// Localized string source, created in the constructor and read by CheckNoAccess for the
        /// evaluation message.
        /// </summary>
        ResManager oResManager;
        /// <summary>
        /// Application object passed to GetStoredVirtualCavAttribute by GetCavityCount; the
        /// constructor does not set it.
        /// </summary>
        SldWorks SWApp;

        /// <summary>
        /// Returns true only when the chosen check grants access; any value outside the four listed
        /// levels falls to the default case and yields false with no message. AccessType and
        /// SWAppObj are passed by reference, but this method itself only reads them and forwards
        /// the application object to the check.
        /// </summary>
        public bool CheckAccess(ref CLockCheck.AccessType AccessType, string MsgTitle, ref SldWorks SWAppObj)
        {
            bool CheckAccess = false;

            switch (AccessType)
            {
                case CLockCheck.AccessType.FullAccess:
                    // Grants access immediately without looking at the application or showing
                    // anything.
                    CheckAccess = CheckFullAccess(ref SWAppObj, MsgTitle);
                    break;
                case CLockCheck.AccessType.NoAccess:
                    // Refuses after showing the evaluation notice titled with MsgTitle.
                    CheckAccess = CheckNoAccess(ref SWAppObj, MsgTitle);
                    break;
                case CLockCheck.AccessType.CavityLimit:
                    // The last argument picks the check variant: false here for the plain cavity
                    // limit, true below for the less-than-only level.
                    CheckAccess = CheckCavityLimit(ref SWAppObj, MsgTitle, false);
                    break;
                case CLockCheck.AccessType.CavityLimitLessThanOnly:
                    CheckAccess = CheckCavityLimit(ref SWAppObj, MsgTitle, true);
                    break;
                default:
                    CheckAccess = false;
                    break;
            }
            return CheckAccess;
        }

        /// <summary>
        /// Full access needs no check; the parameters are accepted only to match the shape of the
        /// other checks.
        /// </summary>
        private bool CheckFullAccess(ref SldWorks SWAppObj, string MsgTitle)
        {
            bool bResult = true;
            return bResult;
        }

        /// <summary>
        /// Shows a modal information box with the localized EvaluationVersionNoAccess text, so the
        /// call blocks until the user closes it, then returns false.
        /// </summary>
        private bool CheckNoAccess(ref SldWorks SWAppObj, string MsgTitle)
        {
            bool CheckNoAccess = false;

            Interaction.MsgBox(oResManager.GetString("EvaluationVersionNoAccess"), Constants.vbInformation, MsgTitle);

            return CheckNoAccess;
        }

        /// <summary>
        /// Counts cavities by walking the model's top-level features once, from FirstFeature
        /// through GetNextFeature, adding to a running total from three feature types; other types
        /// add nothing. UnderCut, Slot and Oring types are not counted in any branch, and text
        /// comparisons ignore case by lowering both sides. An exception inside a branch is
        /// swallowed, so the count gathered so far stands and the walk moves on.
        /// </summary>
        private int GetCavityCount(ref ModelDoc2 oModel)
        {
            Feature oFeature, oSubFeature;
            int GetCavityCount = 0;
            oFeature = (Feature)oModel.FirstFeature();
            while (!(oFeature == null))
            {
                // A revolved cut counts as one cavity only when its first sub-feature is a profile
                // sketch followed by an Attribute sub-feature whose trimmed CavityType text is not
                // one of the excluded types.
                if (Strings.LCase(oFeature.GetTypeName()) == Strings.LCase("RevCut"))
                {
                    oSubFeature = (Feature)oFeature.GetFirstSubFeature();
                    // GetNextSubFeature is checked for null before the second sub-feature is
                    // taken, so a cut with a single sub-feature is skipped.
                    if (oSubFeature != null && oSubFeature.GetNextSubFeature() != null && Strings.LCase(oSubFeature.GetTypeName()) == Strings.LCase("ProfileFeature"))
                    {
                        oSubFeature = (Feature)oSubFeature.GetNextSubFeature();
                        if (Strings.LCase(oSubFeature.GetTypeName()) == Strings.LCase("Attribute"))
                        {
                            try
                            {

                                // The attribute is read through its specific feature; a missing
                                // CavityType parameter gives null and adds nothing.
                                Parameter oParameter = (Parameter)((Attribute)oSubFeature.GetSpecificFeature2()).GetParameter("CavityType");
                                if (oParameter != null)
                                {
                                    {
                                        string apostropheVariable = Strings.Trim(oParameter.GetStringValue());
                                        // For example a CavityType of " slot " trims to "slot",
                                        // matches Slot after lowering and is not counted.
                                        if (Strings.LCase(apostropheVariable) != Strings.LCase("UnderCut") && Strings.LCase(apostropheVariable) != Strings.LCase("Slot") && Strings.LCase(apostropheVariable) != Strings.LCase("Oring"))
                                        {
                                            GetCavityCount++;
                                        }
                                    }
                                }
                            }
                            catch (Exception exc)
                            {
                                // We expect some errors here, simply ignore them, nothing that can be done, these virtual objects are usually invalid
                            }
                        }
                    }
                }
                else if (Strings.LCase(oFeature.GetTypeName()) == Strings.LCase("AdvHoleWzd"))
                {
                    // Set when any sub-feature after the first carries a FeatureCavityStructure
                    // parameter; only then is the hole counted at all.
                    bool C01BCavCheck = false;
                    oSubFeature = (Feature)oFeature.GetFirstSubFeature();
                    // The first sub-feature is skipped and the search starts at the second.
                    oSubFeature = (Feature)oSubFeature.GetNextSubFeature();

                    try
                    {
                        while (!(oSubFeature == null))
                        {
                            if (Strings.LCase(oSubFeature.GetTypeName()) == Strings.LCase("Attribute"))
                            {
                                Parameter oParameter = (Parameter)((Attribute)oSubFeature.GetSpecificFeature2()).GetParameter("FeatureCavityStructure");
                                if (oParameter != null)
                                {
                                    C01BCavCheck = true;
                                    break;
                                }
                            }

                            oSubFeature = (Feature)oSubFeature.GetNextSubFeature();
                        }
                        if (C01BCavCheck)
                        {
                            // A feature whose name contains BHGroup adds one cavity per point in
                            // the sketch of its first sub-feature, so a group sketch with 4 points
                            // adds 4.
                            if (oFeature.Name.Contains("BHGroup"))
                            {
                                oSubFeature = (Feature)oFeature.GetFirstSubFeature();
                                if (oSubFeature != null)
                                {
                                    Sketch oSketch = (Sketch)oSubFeature.GetSpecificFeature2();
                                    if (oSketch != null)
                                    {
                                        GetCavityCount = GetCavityCount + oSketch.GetSketchPointsCount2();
                                    }
                                }
                            }
                            else
                            {
                                // The feature is boxed into an object so it can go by reference to
                                // GetStoredVirtualCavAttribute, then is cast back afterwards.
                                object oFeatureObject = oFeature;
                                string strCavStruct = GetStoredVirtualCavAttribute(SWApp, oModel, ref oFeatureObject, "FeatureCavityStructure");
                                oFeature = (Feature)oFeatureObject;
                                // Appending an empty string turns a null result, which
                                // GetStoredVirtualCavAttribute returns after an error, into an
                                // empty string, so the blank test below skips both cases.
                                var tempText = strCavStruct + "";
                                if (tempText.Trim() != "")
                                {
                                    // The stored text is parsed into a cavity structure; if
                                    // parsing yields null nothing is counted.
                                    var C01BCavStructure = CCavityStructure.ReadFromString(strCavStruct);
                                    if (C01BCavStructure != null)
                                    {
                                        if (Strings.LCase(C01BCavStructure.CavityType) != Strings.LCase("UnderCut") && Strings.LCase(C01BCavStructure.CavityType) != Strings.LCase("Slot") && Strings.LCase(C01BCavStructure.CavityType) != Strings.LCase("Oring"))
                                        {
                                            GetCavityCount++;
                                        }
                                    }
                                }
                            }
                        }
                    }
                    catch (Exception exc)
                    {
                        // We expect some errors here, simply ignore them, nothing that can be done, these virtual objects are usually invalid
                    }
                }
                else if (Strings.LCase(oFeature.GetTypeName()) == Strings.LCase("BaseBody"))
                {
                    // Each Attribute sub-feature of a base body is checked separately, so one body
                    // can add several cavities; besides the usual three types, Envelope and
                    // ComponentOutline entity types are also left out.
                    try
                    {
                        oSubFeature = (Feature)oFeature.GetFirstSubFeature();
                        while (!(oSubFeature == null))
                        {
                            if (Strings.LCase(oSubFeature.GetTypeName()) == Strings.LCase("Attribute"))
                            {
                                Parameter oParameter = (Parameter)((Attribute)oSubFeature.GetSpecificFeature2()).GetParameter("VirtualEntityType");
                                if (oParameter != null)
                                {
                                    {
                                        string apostropheVariable2 = Strings.Trim(oParameter.GetStringValue());
                                        if (Strings.LCase(apostropheVariable2) != Strings.LCase("UnderCut") && Strings.LCase(apostropheVariable2) != Strings.LCase("Slot") && Strings.LCase(apostropheVariable2) != Strings.LCase("Oring") && Strings.LCase(apostropheVariable2) != Strings.LCase("Envelope") && Strings.LCase(apostropheVariable2) != Strings.LCase("ComponentOutline"))
                                        {
                                            GetCavityCount++;
                                        }
                                    }
                                }
                            }

                            oSubFeature = (Feature)oSubFeature.GetNextSubFeature();
                        }
                    }
                    catch (Exception exc)
                    {
                        // We expect some errors here, simply ignore them, nothing that can be done, these virtual objects are usually invalid
                    }
                }
                // Advances to the next top-level feature; the loop ends when this returns null.
                oFeature = (Feature)oFeature.GetNextFeature();
            }

            oFeature = null;
            oSubFeature = null;

            return GetCavityCount;
        }

        /// <summary>
        /// Returns the string value of the parameter named ATTBName on the first Attribute
        /// sub-feature of the given feature, an empty string when no such sub-feature or parameter
        /// exists, and null when any call throws. The feature arrives as an object and is handled
        /// through dynamic, so its members are resolved only at run time.
        /// </summary>
        public string GetStoredVirtualCavAttribute(SldWorks SwApp, ModelDoc2 oModel, ref object oFeature, string ATTBName)
        {
            dynamic oFeature2 = oFeature;
            string strTemp;
            Parameter oParameter = null;

            try
            {
                // Sub-features are scanned in order and the scan stops at the first Attribute one,
                // even if that one lacks the parameter.
                Feature oFeatureLocal = oFeature2.GetFirstSubFeature();

                Attribute oAttribute;
                while (!(oFeatureLocal == null))
                {
                    if (Strings.LCase(oFeatureLocal.GetTypeName()) == Strings.LCase("Attribute"))
                    {
                        if (oFeatureLocal == null)
                        {
                            AttributeDef oAttributeDef;

                            oAttributeDef = (AttributeDef)SwApp.DefineAttribute("VESTVIRTUALPART");
                            oAttribute = oAttributeDef.CreateInstance5(oModel, oModel, "VESTVIRTUALPART", (int)swAttributeCreateOptions_e.swAttributeCreateOptions_UpdateInstances, (int)swInConfigurationOpts_e.swThisConfiguration);
                            if (oAttribute == null)
                            {
                                //Need to Add New Attribute
                                oAttributeDef.AddParameter(ATTBName, (int)swParamType_e.swParamTypeString, 0, (int)swParamOption_e.swParamOptionNone);
                                oAttributeDef.Register();
                                //Create it again
                                oAttribute = oAttributeDef.CreateInstance5(oModel, oModel, "VESTVIRTUALPART", (int)swAttributeCreateOptions_e.swAttributeCreateOptions_UpdateInstances, (int)swInConfigurationOpts_e.swThisConfiguration);
                                oParameter = (Parameter)oAttribute.GetParameter(ATTBName);
                                break;
                            }
                            else
                            {
                                oParameter = (Parameter)oAttribute.GetParameter(ATTBName);
                                if (oParameter == null)
                                {
                                    //Need to Add New Attribute
                                    oAttribute.Delete(true);
                                    oAttributeDef.AddParameter("VESTVirtualCavities", (int)swParamType_e.swParamTypeString, 0, (int)swParamOption_e.swParamOptionNone);
                                    oAttributeDef.Register();
                                    //Create it again     
                                    oAttribute = oAttributeDef.CreateInstance5(oModel, oModel, "VESTVIRTUALPART", (int)swAttributeCreateOptions_e.swAttributeCreateOptions_UpdateInstances, (int)swInConfigurationOpts_e.swThisConfiguration);
                                    oParameter = (Parameter)oAttribute.GetParameter(ATTBName);
                                    break;
                                }
                            }

                        }
                        else
                        {
                            // Reads the named parameter from the attribute and leaves the loop;
                            // later Attribute sub-features are never looked at.
                            oAttribute = (Attribute)oFeatureLocal.GetSpecificFeature2();
                            oParameter = (Parameter)oAttribute.GetParameter(ATTBName);
                            break;
                        }
                    }
                    oFeatureLocal = (Feature)oFeatureLocal.GetNextSubFeature();
                }

                oFeatureLocal = null;
                oAttribute = null;

                // oParameter stays null when no Attribute sub-feature was found, giving the
                // empty-string result.
                if (oParameter != null)
                {
                    strTemp = oParameter.GetStringValue();
                }
                else
                {
                    strTemp = "";
                }
            }
            catch (Exception exc)
            {
                // Null marks a failure, distinct from the empty string for a missing value;
                // GetCavityCount treats both alike.
                strTemp = null;
                // We expect some errors here, simply ignore them, nothing that can be done, these virtual objects are usually invalid
            }

            return strTemp;
        }

        /// <summary>
        /// Creates the resource manager used for messages; SWApp is left unset here.
        /// </summary>
        public CLockCheck()
        {
            // Resource Manager
            oResManager = new ResManager();
        }
    }
}
