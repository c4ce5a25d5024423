using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Schema;
using System.Xml.XPath;
using System.Windows.Forms;
using Studio.Tools.CCT.Data.Templates;
using Eval;
using ZedGraph;
using System.Drawing;
using UserCurveTool.Languages;
using Studio.Tools.CCT.Data.Interface;
using System.Data;


namespace Studio.Tools.CCT.Data
{
    /// <summary>
    /// class represents the main document of the CCT document
    /// it handles all curves, the curve generation
    /// and document memeber change events
    /// </summary>
    public class CurveDocument
    {
        public TemplateAdapter_MultiLang TemplateAdapter
        {
            get
            {
                return mTemplateAdapter;
            }
        }

        #region attributes
        // the list of all curves of the document
        private List<Curve> mCurvesList;
        // the curve currently selected
        private Curve mCurrentSelection;

        // object to retrieve all the templates installed
        private TemplateAdapter_MultiLang mTemplateAdapter;

        private Random mRandomGen;

        #endregion

        #region constructors
        /// <summary>
        /// The document starts with no curves and no selection.
        /// </summary>
        public CurveDocument(TemplateAdapter_MultiLang dtAdapter)
        {
            mCurvesList = new List<Curve>();
            mCurrentSelection = null;
            mTemplateAdapter = dtAdapter;
            mRandomGen = new Random();
        }
        #endregion

        public static string sTemplateFirstElementName
        {
            get
            {
                return LanguageResources.GetString("SelectTemplate");
            }
        }

        #region properties

        public Curve CurrentSelection
        {
            get
            {
                return mCurrentSelection;
            }
            // Only a real change raises SelectionChange, so assigning the same curve again is
            // silent.
            set
            {
                if (mCurrentSelection != value)
                {
                    mCurrentSelection = value;
                    RaiseSelectionChange(mCurrentSelection);
                }
            }
        }

        public List<Curve> CurvesList
        {
            get
            {
                return mCurvesList;
            }
        }
        #endregion

        #region events

        /// <summary>
        /// raised when the selection changed
        /// </summary>
        public event EventHandler<CurveSelectionEventArgs> SelectionChange;
        /// <summary>
        /// raised when the list of curves changed, because a curve has been removed, added or updated
        /// </summary>
        public event EventHandler<CurvesListChangedEventArgs> CurveListChange;
        /// <summary>
        /// raised when a curve is updated or moved
        /// </summary>
        public event EventHandler<CurveUpdateEventArgs> CurveUpdate;
        #endregion
        #region observable part

        private void RaiseSelectionChange(Curve selectedCurve)
        {
            if (SelectionChange == null)
            {
                return;
            }
            SelectionChange(this, new CurveSelectionEventArgs(selectedCurve));
        }

        public void RaiseCurveListChanged(Curve changedCurve, eChangeMode mode)
        {
            if (CurveListChange == null)
            {
                return;
            }
            CurveListChange(this, new CurvesListChangedEventArgs(changedCurve, mode));
        }

        /// <summary>
        /// Unlike the other raisers, this one has no null check on the event, so raising it with no
        /// subscriber throws.
        /// </summary>
        private void RaiseCurveUpdate(Curve updateCurve, eCurveUpdateMode mode)
        {
            if (updateCurve == null)
            {
                return;
            }
            CurveUpdate(this, new CurveUpdateEventArgs(updateCurve, mode));
        }

        #endregion

        #region methods
        /// <summary>
        /// creates a new curve
        /// </summary>
        /// <returns>the curve created</returns>
        public Curve NewCurve()
        {
            return NewCurve(LanguageResources.GetString("NewCurve"), LanguageResources.GetString("CurveDescription"));
        }
        
        /// <summary>
        /// creates a new curve
        /// </summary>
        /// <param name="name">the name of the curve</param>
        /// <param name="desc">the description</param>
        /// <returns>the curve created</returns>
        private Curve NewCurve(string name, string desc)
        {
            Curve cv = new Curve(null, this);
            cv.NameLow = name;
            cv.Description = desc;
            cv.PointSymbol = SymbolType.Circle;
            cv.Color = GetRandomColor();
            cv.ShowView = true;
            cv.ShadowCurve = new Curve(this);
            cv.ShadowCurve.ShadowParent = cv;
            cv.ShadowCurve.PointSymbol = SymbolType.XCross;
            cv.ShadowCurve.Color = GetRandomColor();
            cv.ShadowCurve.ShowView = false;

            cv.Modified = false;

            return cv;
        }

        /// <summary>
        /// gets a random color
        /// </summary>
        /// <returns>a random color</returns>
        private Color GetRandomColor()
        {
            // Each channel is capped below 240, so a colour is never pure white and stays visible
            // on a light graph.
            int maxValue = 240;
            return Color.FromArgb(mRandomGen.Next(maxValue), mRandomGen.Next(maxValue), mRandomGen.Next(maxValue));
        }

        /// <summary>
        /// adds a curve to the document
        /// </summary>
        /// <param name="Cv">the curve to add</param>
        public void AddCurve(Curve Cv)
        {
            mCurvesList.Add(Cv);
            RaiseCurveListChanged(Cv, eChangeMode.eAdd);
        }

        public void ModifiedCurve(Curve Cv)
        {
            RaiseCurveListChanged(Cv, eChangeMode.eModify);
        }

        /// <summary>
        /// removes a curve from the document
        /// </summary>
        /// <param name="Cv">the curve to remove</param>
        public void RemoveCurve(Curve Cv)
        {
            mCurvesList.Remove(Cv);
            RaiseCurveListChanged(Cv, eChangeMode.eRemove);
        }

        /// <summary>
        /// Returns -1 for an invalid formula, -2 or -3 for a missing template, and 0 on success;
        /// the curve is added and interpolated.
        /// </summary>
        public int GenerateCurve(Formula pFormula, object template, string curveName)
        {
            if (pFormula.isValid == false)
            {
                return -1;
            }
            
            if ((template is Template) == false)
            {
                return -2;
            }
            

            string desc = String.Empty;
            if (String.IsNullOrEmpty(curveName))
            {
                desc = LanguageResources.GetString("NewCurve");
            }
            else
            {
                desc = curveName;
            }
            Curve cv = NewCurve(desc, pFormula.Expression);
            cv.Template = template as Template;
            

            if (cv.Template == null)
            {
                return -3;
            }

            // For reset characteristics the fixed DMT value applies to the right of DMTx instead
            // of the left.
            bool modeDeclining = false;
            if (pFormula.CurveCharacteristicType == eCurveCharacteristicType.eReset)
            {
                modeDeclining = true;
            }

            
            XML_CurveDefinitionItem cd = cv.Template.CurveDefinition;
            
             
            int pointIndex = 0;
            foreach (Xml_RangeItem range in cd.Points.Ranges)
            {
                int j = 0;
                // Only the last range includes its end point. With Value=5 on 0..1 the last range
                // gives 0, .25, .5, .75, 1, while an earlier range gives 0, .2, ... .8, so
                // boundaries are not duplicated.
                if (range.Iend == cd.Points.Ranges[cd.Points.Ranges.Count - 1].Iend)
                {
                    j = 1;
                }

                for (int rangeindex = 0; rangeindex < (range.Value); rangeindex++)
                {
                    double x = 0;
                    x = rangeindex / ((double)range.Value - j);

                    //ajust values to min and max of the desired range
                    x *= (range.Iend - range.Istart);
                    x += range.Istart;

                    // The sample x is passed to the expression as the constant Q.
                    pFormula.Constants["Q"] = x;
                    double y = 0;
                    if (pFormula.DMTstate == false ||
                        ((!modeDeclining && x < pFormula.DMTx) || (modeDeclining && x > pFormula.DMTx)))
                    {
                        try
                        {
                            y = pFormula.EvaluateFormula();
                        }
                        catch (Exception)
                        {
                            // When evaluation fails at x=1 the point is set to infinity; anywhere
                            // else the formula is retried with Q=double.Epsilon, which may throw
                            // again.
                            if (x == 1)
                            {
                                y = double.PositiveInfinity;
                            }
                            else
                            {
                                // use subst value instead
                                pFormula.Constants["Q"] = double.Epsilon;
                                y = pFormula.EvaluateFormula();
                            }
                        }
                    }
                    else
                    {
                        y = pFormula.DMTy;
                    }

                    // Tags hold running indices across all ranges, which lets CompareTo order
                    // points that share the same X.
                    cv.Points.Add(new CurvePoint(x, y, pointIndex.ToString()));
                    pointIndex++;
                }
                
            }

            

            cv.FormulaName = pFormula.Name.ToString();
            // Sorting depends on the numeric tags set above.
            cv.Points.Sort();
            cv.CreationMethod = Curve.CurveCreationMethod.ByFormula;

            // The curve must be in the list before interpolation, and interpolation works on the
            // shadow copy.
            AddCurve(cv);
            UpdateCurveShadowAndInterpolate(cv);
            return 0;
        }

        public void UpdateCurveShadowAndInterpolate(Curve cv)
        {
            CopyCurvePointsToShadow(cv);
            Interpolate(cv);
        }

        /// <summary>
        /// Replaces the shadow's points with copies, so later edits to the shadow leave the
        /// original untouched.
        /// </summary>
        public void CopyCurvePointsToShadow(Curve cv)
        {
            if (cv == null)
            {
                return;
            }
            cv.ShadowCurve.Points.Clear();
            CurvePoint copyPoint;
            foreach (CurvePoint Cp in cv.Points)
            {
                copyPoint = new CurvePoint(Cp.X, Cp.Y, Cp.Tag);
                cv.ShadowCurve.Points.Add(copyPoint);
            }
        }

        /// <summary>
        /// enables or disables the showing of the points of the curve
        /// </summary>
        /// <param name="Cv">the curve to change the state</param>
        /// <param name="bState">the state</param>
        public void ShowCurvePoints(Curve Cv, bool bState)
        {
            if (Cv == null)
            {
                return;
            }
            Cv.ShowPoints = bState;
            RaiseCurveListChanged(Cv, eChangeMode.eShowPoints);
        }

        /// <summary>
        /// enables or disables the view of the curve
        /// </summary>
        /// <param name="Cv">the curve</param>
        /// <param name="bState">the state</param>
        public void ShowView(Curve Cv, bool bState)
        {
            if (Cv == null)
            {
                return;
            }
            Cv.ShowView = bState;
            RaiseCurveListChanged(Cv, eChangeMode.eShowView);
        }

        public void ChangeCurveColor(Curve Cv)
        {
            RaiseCurveListChanged(Cv, eChangeMode.eCurveColorChanged);
        }

        /// <summary>
        /// change the characteristic of the curve
        /// </summary>
        /// <param name="Cv">the curve</param>
        /// <param name="Idx">the index of the characteristic in the control</param>
        /// <returns>returns 0 if successfull</returns>
        public int CharacteristicChanged(Curve Cv, int Idx)
        {
            // Only indices 0 to 3 map onto eCurveSubdomain; anything else is rejected without
            // changing the curve.
            if (Idx < 0 || Idx > 3)
            {
                return -1;
            }
            Cv.SubDomain = (int)(Studio.Format.Parsers.eCurveSubdomain)Idx;
            return 0;
        }


        public Formula NewFormula()
        {
            Formula f = new Formula();
            f.Name = Formula.mNewFormulaName;
            return f;
        }

        /// <summary>
        /// tells if the curve could be interpolated
        /// </summary>
        /// <param name="cv">the curve to interpolate</param>
        /// <returns>true if it is possible</returns>
        public bool IsInterpolationPossible(Curve cv)
        {
            if(cv == null)
            {
                return false;
            }

            return cv.IsInterpolationPossible;
        }

        /// <summary>
        /// interpolates the curve
        /// </summary>
        /// <param name="cv">the curve to interpolate</param>
        public int Interpolate(Curve cv)
        {
            if (cv.ShadowCurve == null)
            {
                return -10;
            }

            if (IsInterpolationPossible(cv.ShadowCurve) == false)
            {
                return -11;
            }


            
            return cv.ShadowCurve.Interpolate();
        }
        
        
        public int SetCurveTemplate(Curve cv, string templateName)
        {
            if (cv == null || String.IsNullOrEmpty(templateName))
            {
                return -1;
            }
            
            return cv.SetTemplateMemberByName(templateName);
        }

        /// <summary>
        /// fills the combobox of the templates with the needed values
        /// </summary>
        /// <param name="cb">the combobox to fill</param>
        public void FillTemplates(ComboBox cb)
        {
            if (cb == null)
            {
                return;
            }
            // The placeholder stays at index 0, so template items start at index 1.
            ResetTemplateValuesInCombo(cb);
            cb.BeginUpdate();
            cb.DisplayMember = "Name";

            foreach (Template tItem in TemplateAdapter.Templates)
            {
                cb.Items.Add(tItem);
            }

            cb.EndUpdate();
        }

        public void ResetTemplateValuesInCombo(ComboBox cb)
        {
            cb.Items.Clear();
            cb.Items.Add(sTemplateFirstElementName);
            cb.SelectedIndex = 0;
        }

        #endregion


    }
}
