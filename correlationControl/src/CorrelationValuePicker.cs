/*
 * Hosts a ZedGraph chart in a Windows Forms user control where the user picks a point on one
 * selected curve and reads its coordinates. Callers add curves or bars through addCurve and
 * addBar. Selectable ones are kept in graphCurves and mirrored in the curve combo box, and the
 * mouse-move and Y-entry handlers search that curve to place two dark-gray crosshair LineObj items
 * and update selX/selY. The mouse down, move and up handlers share legMoveStart and the
 * legXStart/legYStart offsets to drag the legend. Copy, save, print and preview all go through
 * getDiagramImage, which renders a copy of the pane at the page size held by pageSetup and adds a
 * footer through insertInfoRectangle.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Printing;

using ZedGraph;

namespace correlationControl
{
    /// <summary>
    /// Summary description for CorrelationValuePicker.
    /// </summary>
    [ToolboxItem(true)]
    public class CorrelationValuePicker : UserControl
    {
        /// <summary>
        /// Screen position of the last point found under the mouse; graph_MouseMove uses it to
        /// measure the point's horizontal distance from the cursor.
        /// </summary>
        private PointF nuovo;
        /// <summary>
        /// Vertical crosshair line through the picked point. A new instance is built on each
        /// selection, after every LineObj has been removed from the pane.
        /// </summary>
        private LineObj incrocioX;
        /// <summary>
        /// Horizontal crosshair line through the picked point, rebuilt the same way as incrocioX.
        /// </summary>
        private LineObj incrocioY;
        /// <summary>
        /// Written by graph_MouseMove and valueY_KeyUp; both stay 0 until a point has been picked.
        /// </summary>
        private double selX = 0;    // currently selected X coordinate
        private double selY = 0;    // currently selected Y coordinate
        /// <summary>
        /// Selectable curves and bars in the order they were added. showCurve and isCurveVisible
        /// use a position in this list as an index into GraphPane.CurveList.
        /// </summary>
        private ArrayList graphCurves = new ArrayList();

        // print
        PageSetupDialog pageSetup = null;
        /// <summary>
        /// Print objects are created in the constructors. printHandler draws the document's pages
        /// and preview_Click previews it.
        /// </summary>
        PrintPreviewDialog pagePreview = null;
        PrintDialog printDialog = null;
        PrintDocument document = null;

        private RectangleF rect;        // printable area
        private int IntColor;           // color int for bar graph

        /// <summary>
        /// Static, so shared by every instance. getDiagramImage passes author, company, owner,
        /// version, fileName and logo to insertInfoRectangle for the footer of each exported image.
        /// </summary>
        public static string author = "<author>";
        public static string company = "<company>";
        public static string owner = "<owner>";
        public static string version = "<version>";
        public static string fileName = "";
        public static Bitmap logo = null;

        /// <summary>
        /// True from a mouse-down on the legend until the next mouse-up. While it is set,
        /// graph_MouseMove keeps repositioning the legend.
        /// </summary>
        private bool legMoveStart = false;

        /// <summary>
        /// Backing fields for the title properties; the title text boxes' TextChanged handlers also
        /// write them.
        /// </summary>
        private string graphTitle = "";
        private string xAxisTitle = "";
        private string yAxisTitle = "";
        /// <summary>
        /// Offset, as a fraction of the control size, between the grab point and the legend's
        /// right/top edge. It is subtracted from the cursor fraction while dragging, so the legend
        /// keeps the same position relative to the cursor.
        /// </summary>
        private float legXStart;
        private float legYStart;

        private int symbolSize = 5;

        /// <summary>
        /// Designer container, disposed in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel3;
        private ZedGraph.ZedGraphControl graph;
        private Elegant.Ui.Panel panel2;
        private Elegant.Ui.Label lblSelectedPoint;
        private Elegant.Ui.Label label1;
        private Elegant.Ui.CheckBox visibility;
        private Elegant.Ui.Button print;
        private Elegant.Ui.Button save;
        private Elegant.Ui.Button copy;
        private Elegant.Ui.Button setup;
        private Elegant.Ui.Button preview;
        private Elegant.Ui.Label label2;
        private Elegant.Ui.TextBox valueY;
        private Elegant.Ui.TextBox valueX;
        private Elegant.Ui.Label label3;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.GroupBox groupBox3;
        private Elegant.Ui.NumericUpDown numFontSize;
        private Elegant.Ui.Label label4;
        private Elegant.Ui.Label label6;
        private Elegant.Ui.Label label5;
        public Elegant.Ui.TextBox txtYTitle;
        public Elegant.Ui.TextBox txtXTitle;
        private Elegant.Ui.Label label7;
        public Elegant.Ui.TextBox txtTitle;
        public Elegant.Ui.CheckBox checkBox1;
        public Elegant.Ui.CheckBox showEnvelope;
        public Elegant.Ui.CheckBox fillEnvelope;
        public Elegant.Ui.CheckBox chkShowMarkers;
        public Elegant.Ui.ComboBox cmbCurves;
        public System.Windows.Forms.TabControl tabsOptions;
        public System.Windows.Forms.TabPage tabSettings;
        public System.Windows.Forms.TabPage tabOptions;
        private System.Windows.Forms.Panel panelCoordinates;
        private System.Windows.Forms.Panel panel5;

        /// <summary>
        /// Carries the chosen point as a third argument besides the usual sender and EventArgs.
        /// </summary>
        public delegate void OnSelectPointHandler(object sender, EventArgs e, ZedGraph.PointD p);
        /// <summary>
        /// Raised by graph_MouseMove each time the crosshair snaps to a point. valueY_KeyUp changes
        /// the selection without raising it.
        /// </summary>
        public event OnSelectPointHandler OnSelectPoint;

        public double SelectedXValue
        {
            get { return selX; }
        }

        public double SelectedYValue
        {
            get { return selY; }
        }

        // get zedgraph control
        public ZedGraph.ZedGraphControl GraphControl
        {
            // Gives callers direct access to the inner chart and its pane. getDiagramImage reads
            // the title through it.
            get { return this.graph; }
        }

        // set and get curve selector visibility
        public bool CurveSelectorVisible
        {
            get { return this.cmbCurves.Visible; }
            // The "Select a curve" label is shown and hidden together with the combo box.
            set
            {
                this.cmbCurves.Visible = value;
                this.label1.Visible = value;
            }
        }

        // set and get the title
        public string GraphTitle
        {
            get { return graphTitle; }
            // Keeps the field, the pane title and the Title text box in step, then requests a
            // repaint.
            set
            {
                graphTitle = value;
                graph.GraphPane.Title.Text = graphTitle;
                txtTitle.Text = graphTitle;
                graph.Invalidate();
            }
        }

        // set and get the x-axis title
        public string XAxisTitle
        {
            get { return xAxisTitle; }
            set
            {
                xAxisTitle = value;
                graph.GraphPane.XAxis.Title.Text = xAxisTitle;
                txtXTitle.Text = xAxisTitle;
                graph.Invalidate();
            }
        }

        // set and get the y-axis title
        public string YAxisTitle
        {
            get { return yAxisTitle; }
            set
            {
                yAxisTitle = value;
                graph.GraphPane.YAxis.Title.Text = yAxisTitle;
                txtYTitle.Text = yAxisTitle;
                graph.Invalidate();
            }
        }

        public int SymbolSize
        {
            get { return symbolSize; }
            set { symbolSize = value; }
        }

        /// <summary>
        /// Both constructors set up the grids and axis formatting and then create the print
        /// objects, so a change to that setup has to be made in both. This one leaves the titles
        /// empty.
        /// </summary>
        public CorrelationValuePicker()
        {
            InitializeComponent();

            graph.GraphPane.XAxis.MajorGrid.IsVisible = true;
            graph.GraphPane.XAxis.Scale.FormatAuto = true;
            graph.GraphPane.YAxis.MajorGrid.IsVisible = true;
            graph.GraphPane.YAxis.Scale.FormatAuto = true;
            graph.GraphPane.XAxis.Scale.FormatAuto = true;
            graph.GraphPane.YAxis.Scale.FormatAuto = true;

            // print stuff
            pageSetup = new PageSetupDialog();
            // One PrinterSettings instance is shared by the page setup dialog, the document and
            // the print dialog, so a printer chosen in one is seen by the others.
            pageSetup.PrinterSettings = new PrinterSettings();
            pageSetup.PageSettings = new PageSettings(pageSetup.PrinterSettings);

            pagePreview = new PrintPreviewDialog();
            document = new System.Drawing.Printing.PrintDocument();
            document.PrinterSettings = pageSetup.PrinterSettings;
            // Every page that is printed or previewed is drawn by printHandler.
            document.PrintPage += new System.Drawing.Printing.PrintPageEventHandler(this.printHandler);

            pageSetup.Document = document;
            // Landscape is forced and the orientation choice is locked. getDiagramImage sizes its
            // bitmap from these page bounds.
            pageSetup.PageSettings.Landscape = true;
            pageSetup.AllowOrientation = false;

            printDialog = new PrintDialog();
            printDialog.PrinterSettings = pageSetup.PrinterSettings;
        }


        /// <summary>
        /// Does the same as the default constructor, but first stores the three titles in the
        /// fields, the pane and the text boxes.
        /// </summary>
        public CorrelationValuePicker(String graphTitle, String xAxisTitle, String yAxisTitle)
        {
            InitializeComponent();
            this.graphTitle = graphTitle;
            this.xAxisTitle = xAxisTitle;
            this.yAxisTitle = yAxisTitle;

            graph.GraphPane.Title.Text = graphTitle;
            graph.GraphPane.XAxis.Title.Text = xAxisTitle;
            graph.GraphPane.YAxis.Title.Text = yAxisTitle;
            txtTitle.Text = graphTitle;
            txtXTitle.Text = xAxisTitle;
            txtYTitle.Text = yAxisTitle;
            graph.GraphPane.XAxis.MajorGrid.IsVisible = true;
            graph.GraphPane.XAxis.Scale.FormatAuto = true;
            graph.GraphPane.YAxis.MajorGrid.IsVisible = true;
            graph.GraphPane.YAxis.Scale.FormatAuto = true;
            graph.GraphPane.XAxis.Scale.FormatAuto = true;
            graph.GraphPane.YAxis.Scale.FormatAuto = true;
            graph.Invalidate();

            // print stuff
            pageSetup = new PageSetupDialog();
            pageSetup.PrinterSettings = new PrinterSettings();
            pageSetup.PageSettings = new PageSettings(pageSetup.PrinterSettings);

            pagePreview = new PrintPreviewDialog();
            document = new System.Drawing.Printing.PrintDocument();
            document.PrinterSettings = pageSetup.PrinterSettings;
            document.PrintPage += new System.Drawing.Printing.PrintPageEventHandler(this.printHandler);

            pageSetup.Document = document;
            pageSetup.PageSettings.Landscape = true;
            pageSetup.AllowOrientation = false;

            printDialog = new PrintDialog();
            printDialog.PrinterSettings = pageSetup.PrinterSettings;
        }

        // return the array of X values of the selected curve
        public double[] selectedCurveXValues()
        {
            // Returns null when nothing is selected in the combo box.
            if (cmbCurves.SelectedItem != null)
            {
                GraphCurve curve = (GraphCurve)cmbCurves.SelectedItem;
                return curve.xValues;
            }
            return null;
        }

        // return the array of Y values of the selected curve
        public double[] selectedCurveYValues()
        {
            // Returns null when nothing is selected in the combo box.
            if (cmbCurves.SelectedItem != null)
            {
                GraphCurve curve = (GraphCurve)cmbCurves.SelectedItem;
                return curve.yValues;
            }
            return null;
        }

        /// <summary>
        /// Runs on every mouse move over the chart and does three things in order. It snaps the
        /// crosshair to the nearest point of the selected curve, moves the legend if a drag is in
        /// progress, and turns left-button zoom off while the cursor is over the legend.
        /// </summary>
        private void graph_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            PointF ptMouse = new PointF(e.X, e.Y);
            double maxX;
            double maxY;
            double minX;
            double minY;
            int index = -1;

            if (cmbCurves.SelectedItem != null)
            {
                // Check to see if the mouse is stopped on a curve
                CurveItem curve;
                // Searches only the selected curve's LineItem. index stays -1 when ZedGraph finds
                // no point close enough, and then nothing changes.
                graph.GraphPane.FindNearestPoint(ptMouse, ((GraphCurve)cmbCurves.SelectedItem).myCurve, out curve, out index);

                if (index > -1)
                {
                    // Converts the point from axis scale values to screen pixels so it can be
                    // compared with the cursor position.
                    nuovo = graph.GraphPane.GeneralTransform(new PointF((float)(curve.Points[index].X), (float)(curve.Points[index].Y)), CoordType.AxisXY2Scale);

                    // Snaps only when the point is within 10 pixels horizontally of the cursor;
                    // the vertical distance is not tested here. For example, with the cursor at
                    // x=205, a point at x=212 gives 7 and the crosshair moves, but a point at
                    // x=220 gives 15 and nothing changes.
                    if (System.Math.Abs(e.X - (int)nuovo.X) < 10)
                    {
                        // Removing from GraphObjList inside a foreach would break the enumeration.
                        // Each pass therefore removes one LineObj, breaks, and starts over until a
                        // pass finds none. Every LineObj on the pane is removed this way, not only
                        // the two crosshair lines.
                        bool removed = true;
                        while (removed)
                        {
                            removed = false;
                            foreach (GraphObj go in graph.GraphPane.GraphObjList)
                            {
                                // Find the line object
                                if (go is LineObj)
                                {
                                    graph.GraphPane.GraphObjList.Remove(go);
                                    removed = true;
                                    break;
                                }
                            }
                        }


                        // Maps the control's corner pixels back to scale values, so the crosshair
                        // lines span the visible range in both directions.
                        graph.GraphPane.ReverseTransform(new PointF((float)graph.Size.Width, (float)graph.Size.Height), out maxX, out maxY);
                        graph.GraphPane.ReverseTransform(new PointF(0, 0), out minX, out minY);

                        incrocioX = new LineObj(Color.DarkGray, curve.Points[index].X, minY, curve.Points[index].X, maxY);
                        // The lines are placed in axis scale units rather than pixels, and
                        // A_InFront draws them above the curves.
                        incrocioX.Location.CoordinateFrame = CoordType.AxisXYScale;
                        incrocioX.ZOrder = ZOrder.A_InFront;
                        incrocioY = new LineObj(Color.DarkGray, minX, curve.Points[index].Y, maxX, curve.Points[index].Y);
                        incrocioY.Location.CoordinateFrame = CoordType.AxisXYScale;
                        incrocioY.ZOrder = ZOrder.A_InFront;


                        graph.GraphPane.GraphObjList.Add(incrocioY);
                        graph.GraphPane.GraphObjList.Add(incrocioX);

                        graph.Invalidate();
                        // The text boxes show two decimals, so 3.14159 appears as "3.14", while
                        // selX and selY keep full precision.
                        valueX.Text = curve.Points[index].X.ToString("f2");
                        valueY.Text = curve.Points[index].Y.ToString("f2");
                        selX = curve.Points[index].X;
                        selY = curve.Points[index].Y;

                        EventArgs ev = new EventArgs();
                        // Listeners get the same values as SelectedXValue and SelectedYValue.
                        if (OnSelectPoint != null) OnSelectPoint(this, ev, new PointD(selX, selY));
                    }
                }
            }
            // move the graph legend
            if (legMoveStart)
            {
                // The new legend right/top edge is the cursor position as a fraction of the
                // control, minus the grab offset. For example, the cursor at 350 of 700 px with
                // legXStart 0.1 gives 0.5 - 0.1 = 0.4.
                float xx;
                float yy;
                xx = (float)e.X / (float)graph.Width - legXStart;
                yy = (float)e.Y / (float)graph.Height - legYStart;
                // Float positioning is needed for the pane-fraction Location to take effect.
                graph.GraphPane.Legend.Position = LegendPos.Float;
                graph.GraphPane.Legend.Location = new ZedGraph.Location((double)xx, (double)yy, ZedGraph.CoordType.PaneFraction, ZedGraph.AlignH.Right,
                                                                         ZedGraph.AlignV.Top);
                graph.Invalidate();

            }
            // Checked on every move. Left-drag zoom stays off while the cursor is over the legend,
            // so pressing there starts a legend drag instead of a zoom box.
            int icurve = -1;
            // check if the legend was selected
            if (graph.GraphPane.Legend.FindPoint(new PointF(e.X, e.Y), graph.GraphPane, graph.GraphPane.CalcScaleFactor(),
                out icurve))
            {
                // disable zooming if user has selected the legend
                graph.ZoomButtons = MouseButtons.None;
            }
            else
            {
                // reset zoom
                graph.ZoomButtons = MouseButtons.Left;
            }

        }

        // set the visibility of options panel
        public void showPanel(bool show)
        {

            // Showing the options strip shrinks panel3 so that it ends at the strip's top. Hiding
            // the strip lets panel3 take panel1's full height.
            if (show)
            {
                panel2.Visible = true;
                panel3.Height = panel2.Top;

            }
            else
            {
                panel2.Visible = false;
                panel3.Height = panel1.Height;
            }

        }

        // set the visibility of selector
        public void showSelectorOnly(bool show)
        {
            // Only a true argument changes anything. It hides the option tabs and lets the
            // coordinate panel fill the strip, with the X/Y fields docked left at 200 px and the
            // curve selector docked right at 170 px, then shrinks the strip to 60 px.
            if (show)
            {
                tabsOptions.Visible = false;

                panelCoordinates.Dock = DockStyle.Fill;
                panelCoordinates.Visible = true;


                panel5.Visible = true;
                panel5.Dock = DockStyle.Left;
                panel5.Width = 200;

                groupBox2.Visible = true;
                groupBox2.Dock = DockStyle.Right;
                groupBox2.Width = 170;

                panel2.Height = 60;
            }
        }

        // set the visibility of checks to draw the curve or the envelope
        public void showCheckEnvelopeFill(bool show)
        {
            if (show)
            {
                showEnvelope.Visible = true;
                fillEnvelope.Visible = true;
            }
            else
            {
                showEnvelope.Visible = false;
                fillEnvelope.Visible = false;
            }
        }

        // set the visibility of markers checks
        public void showCheckShowMarkers(bool show)
        {
            if (show)
            {
                this.chkShowMarkers.Visible = true;
            }
            else
            {
                this.chkShowMarkers.Visible = false;
            }
        }

        // set the visibility of min/max check
        public void showCheckMinMax(bool show)
        {
            // checkBox1 is the "Show Min/Max" box, which toggles the TextObj items on the pane.
            if (show)
            {
                this.checkBox1.Visible = true;
            }
            else
            {
                this.checkBox1.Visible = false;
            }
        }


        // set the visibility of curve visible check
        public void showCheckVisible(bool show)
        {
            if (show)
            {
                this.visibility.Visible = true;
            }
            else
            {
                this.visibility.Visible = false;
            }
        }

        // set the enabling of checks to draw the curve or the envelope
        public void enableCheckEnvelopeFill(bool enable)
        {
            if (enable)
            {
                showEnvelope.Enabled = true;
                fillEnvelope.Enabled = true;
            }
            else
            {
                showEnvelope.Enabled = false;
                fillEnvelope.Enabled = false;
            }
        }

        // set the enabling of markers checks
        public void enableCheckShowMarkers(bool enable)
        {
            if (enable)
            {
                this.chkShowMarkers.Enabled = true;
            }
            else
            {
                this.chkShowMarkers.Enabled = false;
            }
        }

        // set the enabling of min/max check
        public void enableCheckMinMax(bool enable)
        {
            if (enable)
            {
                this.checkBox1.Enabled = true;
            }
            else
            {
                this.checkBox1.Enabled = false;
            }
        }


        // set the enabling of curve visible check
        public void enableCheckVisible(bool enable)
        {
            if (enable)
            {
                this.visibility.Enabled = true;
            }
            else
            {
                this.visibility.Enabled = false;
            }
        }


        // set or get the titles read only/writeable
        public bool titleReadOnly
        {

            // The getter reads only txtTitle, while the setter applies the value to all three
            // title boxes.
            get { return txtTitle.ReadOnly; }
            set
            {
                txtTitle.ReadOnly = value;
                txtXTitle.ReadOnly = value;
                txtYTitle.ReadOnly = value;
            }
        }

        // add a curve to the chart
        public void addCurve(GraphCurve curve)
        {
            // A curve added through this overload is selectable.
            addCurve(curve, true);
        }

        // add a curve to the chart
        public void addCurve(GraphCurve curve, bool selectable)
        {
            // Every curve is added to the pane, but only selectable ones go into graphCurves and
            // the combo box.
            if (selectable) graphCurves.Add(curve);

            LineItem myCurve;
            // The LineItem is created without a symbol; the GraphCurve's own symbol type is
            // applied a few lines below.
            myCurve = graph.GraphPane.AddCurve(curve.CurveName, curve.Values, curve.CurveColor, SymbolType.None);

            // Stores the created LineItem on the GraphCurve so that graph_MouseMove can search its
            // points.
            curve.myCurve = myCurve;
            curve.myCurve.Line.Width = curve.Width;

            // A curve given any symbol gets ShowMarker set to true.
            if (curve.Symbol != SymbolType.None)
            {
                curve.ShowMarker = true;
            }

            curve.myCurve.Symbol.Type = curve.Symbol;
            curve.myCurve.Symbol.Size = 5;


            if (selectable)
            {
                // append the curve name and data to the combobox
                cmbCurves.Items.Clear();
                // The combo box is rebuilt from graphCurves on each call, and the selection goes
                // back to the first curve added, not to the new one. Items[0] exists here because
                // this curve has just been added.
                foreach (GraphCurve item in graphCurves)
                {
                    cmbCurves.Items.Add(item);
                }
                cmbCurves.SelectedItem = cmbCurves.Items[0];
            }
            else
            {
                // Curves that are not selectable are also left out of the legend.
                myCurve.Label.IsVisible = false;
            }

            // calculate panel axis
            graph.GraphPane.AxisChange();

            // After the axes are recalculated, TextObj items on the pane are shown or hidden to
            // match checkBox1.
            foreach (GraphObj go in graph.GraphPane.GraphObjList)
            {
                if (go is TextObj)
                {
                    go.IsVisible = checkBox1.Checked;
                }
            }

            // refresh graph
            graph.Invalidate();
        }


        // add a barchart to the chart
        public void addBar(GraphBar bar)
        {
            addBar(bar, true);
        }


        // add a bar to the chart
        public void addBar(GraphBar bar, bool selectable)
        {

            // Bars can join graphCurves but are never placed in the combo box.
            if (selectable) graphCurves.Add(bar);

            graph.GraphPane.AddBar(bar.BarName, bar.Values, bar.BarColor);

            IntColor++;

            graph.GraphPane.AxisChange();

            // refresh chart
            graph.Invalidate();
        }

        /// <summary>
        /// Empties graphCurves, the pane's curve list and the combo box. Crosshair LineObj and
        /// TextObj items in GraphObjList stay on the pane.
        /// </summary>
        public void clearCurves()
        {
            graphCurves.Clear();
            graph.GraphPane.CurveList.Clear();
            cmbCurves.Items.Clear();
            graph.GraphPane.AxisChange();
            graph.Invalidate();

        }

        public void clearBars()
        {

        }

        // set the visibility of the specified curve
        public bool showCurve(string name, bool visible)
        {
            // Looks up the first entry whose name matches with case-sensitive string Equals and
            // uses its position in graphCurves as the CurveList index. Returns false when the name
            // is not found or the index is past the end of CurveList.
            int index = -1;
            foreach (GraphCurve curve in graphCurves)
            {
                if (curve.CurveName.Equals(name))
                {
                    index = graphCurves.IndexOf(curve);

                    break;
                }
            }
            if (index < 0 || index >= graph.GraphPane.CurveList.Count)
            {
                return false;
            }

            graph.GraphPane.CurveList[index].IsVisible = visible;
            graph.Invalidate();
            return true;
        }

        /// <summary>
        /// Uses the same lookup as showCurve. An unknown name also returns false, so a hidden curve
        /// and a missing one look the same to the caller.
        /// </summary>
        public bool isCurveVisible(string name)
        {
            int index = -1;
            foreach (GraphCurve curve in graphCurves)
            {
                if (curve.CurveName.Equals(name))
                {
                    index = graphCurves.IndexOf(curve);

                    break;
                }
            }
            if (index < 0 || index >= graph.GraphPane.CurveList.Count)
            {
                return false;
            }

            return graph.GraphPane.CurveList[index].IsVisible;
        }

        private void chkShowMarkers_CheckedChanged(object sender, System.EventArgs e)
        {
            RaisePaintEvent(null, null);
        }

        private void cmbCurves_SelectedIndexChanged(object sender, System.EventArgs e)
        {
        }

        private void graph_Click(object sender, System.EventArgs e)
        {
            // Passes chart clicks on as this user control's own Click event.
            OnClick(e);
        }


        private void visibility_CheckedChanged(object sender, System.EventArgs e)
        {
            RaisePaintEvent(null, null);
        }

        private void copy_Click(object sender, System.EventArgs e)
        {
            try
            {
                // A failure while building the image or setting the clipboard is ignored without
                // any message.
                Clipboard.SetImage(this.getDiagramImage());
            }
            catch (Exception)
            {
            }

        }

        private void save_Click(object sender, System.EventArgs e)
        {
            try
            {
                Image bmp = this.getDiagramImage();
                SaveFileDialog saveDialog = new SaveFileDialog();

                saveDialog.AddExtension = true;
                saveDialog.Filter = "Bitmap Files (*.bmp)|*.bmp";
                saveDialog.FilterIndex = 0;
                saveDialog.DefaultExt = "bmp";

                // The file is written only when the dialog returns OK and the file name is longer
                // than 4 characters.
                if (saveDialog.ShowDialog() == DialogResult.OK && saveDialog.FileName.Length > 4)
                {
                    bmp.Save(saveDialog.FileName);
                }
            }
            catch (Exception)
            {
            }
        }




        private void print_Click(object sender, System.EventArgs e)
        {
            try
            {

                // Prints through the shared document, so the page content comes from printHandler.
                if (printDialog.ShowDialog() == DialogResult.OK)
                {
                    document.Print();
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Draws one page: it builds a new diagram image, which also refreshes rect, and places
        /// that image at rect's top-left. HasMorePages is not set, so only one page is produced.
        /// </summary>
        private void printHandler(object sender, PrintPageEventArgs args)
        {
            Image bmp = this.getDiagramImage();

            int x = (int)rect.X;
            int y = (int)rect.Y;

            // print
            args.Graphics.DrawImage(bmp, x, y);
        }

        private void preview_Click(object sender, System.EventArgs e)
        {
            try
            {
                // Previews the shared document, so the preview shows the same page that
                // printHandler prints.
                PrintPreviewDialog pdlg = new PrintPreviewDialog();
                pdlg.Document = this.document;
                pdlg.ShowDialog();
            }
            catch (Exception)
            {
            }
        }


        private void setup_Click(object sender, System.EventArgs e)
        {
            try
            {
                // Page settings chosen here change the size of later images, because
                // getDiagramImage reads PageSettings.Bounds.
                pageSetup.ShowDialog();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Starts a legend drag when the press lands on the legend and records where inside the
        /// legend it was grabbed. Returning false lets ZedGraph go on with its own mouse handling.
        /// </summary>
        bool graph_MouseDownEvent(ZedGraphControl sender, MouseEventArgs e)
        {
            int icurve = -1;

            // check if the user has selected the legend
            if (graph.GraphPane.Legend.FindPoint(new PointF(e.X, e.Y), graph.GraphPane, graph.GraphPane.CalcScaleFactor(),
                out icurve))
            {
                // set legend move mode
                legMoveStart = true;
                // The grab offset is the cursor fraction minus the fraction of the legend's right
                // edge. For example, the cursor at 600 of 700 px with the legend edge at 630 px
                // gives 0.857 - 0.9 = -0.043.
                legXStart = (float)e.X / (float)graph.Width - (graph.GraphPane.Legend.Rect.Right - graph.Left) / graph.Width;
                legYStart = (float)e.Y / (float)graph.Height - (graph.GraphPane.Legend.Rect.Top - graph.Top) / graph.Height;
            }

            return false;
        }

        /// <summary>
        /// Applies the final legend position with the same arithmetic as graph_MouseMove, then ends
        /// the drag.
        /// </summary>
        bool graph_MouseUpEvent(ZedGraphControl sender, MouseEventArgs e)
        {
            // stop moving legend
            if (legMoveStart)
            {
                float xx;
                float yy;
                xx = (float)e.X / (float)graph.Width - legXStart;
                yy = (float)e.Y / (float)graph.Height - legYStart;
                graph.GraphPane.Legend.Position = LegendPos.Float;
                graph.GraphPane.Legend.Location = new ZedGraph.Location((double)xx, (double)yy, ZedGraph.CoordType.PaneFraction, ZedGraph.AlignH.Right,
                                                                         ZedGraph.AlignV.Top);
                graph.Invalidate();
                legMoveStart = false;

            }
            return false;
        }

        private void numFontSize_ValueChanged(object sender, System.EventArgs e)
        {
            // set the legend font size
            graph.GraphPane.Legend.FontSpec.Size = (float)numFontSize.Value;
            // Invalidate marks the control for repaint and Refresh repaints it at once, so the new
            // size (5 to 20 points, per the designer limits) shows immediately.
            graph.Invalidate();
            graph.Refresh();

        }

        /// <summary>
        /// Keeps the field and the pane title in step as the user edits the box.
        /// </summary>
        private void txtXTitle_TextChanged(object sender, System.EventArgs e)
        {
            xAxisTitle = txtXTitle.Text;
            graph.GraphPane.XAxis.Title.Text = xAxisTitle;
            graph.Invalidate();
        }

        private void txtYTitle_TextChanged(object sender, System.EventArgs e)
        {
            yAxisTitle = txtYTitle.Text;
            graph.GraphPane.YAxis.Title.Text = yAxisTitle;
            graph.Invalidate();
        }

        private void txtTitle_TextChanged(object sender, System.EventArgs e)
        {
            graphTitle = txtTitle.Text;
            graph.GraphPane.Title.Text = graphTitle;
            graph.Invalidate();
        }

        /// <summary>
        /// Shows or hides every TextObj on the pane. addCurve applies the same rule again to the
        /// objects present when a curve is added.
        /// </summary>
        private void checkBox1_CheckedChanged(object sender, System.EventArgs e)
        {
            foreach (GraphObj go in graph.GraphPane.GraphObjList)
            {
                if (go is TextObj)
                {
                    go.IsVisible = checkBox1.Checked;
                }
            }
            
            graph.Invalidate();
        }

        /// <summary>
        /// On Enter, finds the point of the selected curve whose Y value is closest to the typed
        /// one and moves the crosshair there. It works like graph_MouseMove but does not raise
        /// OnSelectPoint.
        /// </summary>
        private void valueY_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            try
            {
                if (cmbCurves.SelectedItem != null && e.KeyCode == Keys.Return)
                {
                    GraphCurve graphCurve = (GraphCurve)cmbCurves.SelectedItem;
                    // Parsed with the current culture. Text that is not a number throws, the catch
                    // swallows it, and the selection stays as it was.
                    double cercato = System.Convert.ToDouble(valueY.Text);
                    // The starting error is large enough that the first point normally wins.
                    // Because the test is strict, ties keep the earlier index: for yValues {1, 4,
                    // 6} and an input of 5, the distances are 4, 1, 1, so index 1 is chosen.
                    double errore = 99999999999999.0;
                    int indice = 0;

                    // Loops over the length of xValues while reading yValues, so it relies on both
                    // arrays having the same length.
                    for (int i = 0; i < graphCurve.xValues.Length; i++)
                    {
                        if (System.Math.Abs(graphCurve.yValues[i] - cercato) < errore)
                        {
                            errore = System.Math.Abs(graphCurve.yValues[i] - cercato);
                            indice = i;
                        }
                    }
                    // For a curve with no points, indice stays 0 and this read throws, which the
                    // catch ignores.
                    cercato = graphCurve.yValues[indice];
                    double trovato = graphCurve.xValues[indice];
                    valueY.Text = System.Convert.ToString(cercato);
                    valueX.Text = System.Convert.ToString(trovato);

                    bool removed = true;
                    while (removed)
                    {
                        removed = false;
                        foreach (GraphObj go in graph.GraphPane.GraphObjList)
                        {
                            // Find the line object
                            if (go is LineObj)
                            {
                                graph.GraphPane.GraphObjList.Remove(go);
                                removed = true;
                                break;
                            }
                        }
                    }
                    double maxX;
                    double maxY;
                    double minX;
                    double minY;

                    graph.GraphPane.ReverseTransform(new PointF((float)graph.Size.Width, (float)graph.Size.Height), out maxX, out maxY);
                    graph.GraphPane.ReverseTransform(new PointF(0, 0), out minX, out minY);

                    // Same crosshair as in graph_MouseMove, except this vertical line is drawn
                    // from the top of the range down.
                    incrocioX = new LineObj(Color.DarkGray, trovato, maxY, trovato, minY);
                    incrocioX.Location.CoordinateFrame = CoordType.AxisXYScale;
                    incrocioX.ZOrder = ZOrder.A_InFront;
                    incrocioY = new LineObj(Color.DarkGray, minX, cercato, maxX, cercato);
                    incrocioY.Location.CoordinateFrame = CoordType.AxisXYScale;
                    incrocioY.ZOrder = ZOrder.A_InFront;


                    graph.GraphPane.GraphObjList.Add(incrocioY);
                    graph.GraphPane.GraphObjList.Add(incrocioX);

                    graph.Invalidate();


                    valueX.Text = trovato.ToString("f2");
                    valueY.Text = cercato.ToString("f2");
                    selX = trovato;
                    selY = cercato;

                }
            }
            catch (Exception)
            {
            }

        }

        private void showEnvelope_CheckedChanged(object sender, System.EventArgs e)
        {
            RaisePaintEvent(null, null);
        }

        private void fillEnvelope_CheckedChanged(object sender, System.EventArgs e)
        {
            RaisePaintEvent(null, null);
        }

        //  per disegnare un rettangolo in corrispondenza dei margini del grafico, utile per inserire le info sul grafico (autore e versione)
        public void drawInfoRect(ref Graphics gr, int width, int height)
        {
            int altezzaRettangolo = 100;
            int altezzaRiga = 50;
            int larghezzaDestra = 200;
            int larghezzaCentro = 200;

            Pen pen = new Pen(Color.Black, 2);
            gr.DrawLine(pen, 1, 1, 1, height - 1);
            gr.DrawLine(pen, 1, 1, width - 1, 1);
            gr.DrawLine(pen, 1, height - 1, width - 1, height - 1);
            gr.DrawLine(pen, width - 1, 1, width - 1, height - 1);
            gr.DrawLine(pen, 1, height - altezzaRettangolo, width - 1, height - altezzaRettangolo);
            gr.DrawLine(Pens.Black, 1, height - altezzaRiga, width - larghezzaDestra, height - altezzaRiga);
            gr.DrawLine(Pens.Black, width - larghezzaDestra, height - altezzaRettangolo, width - larghezzaDestra, height - 1);
            gr.DrawLine(Pens.Black, width - larghezzaDestra - larghezzaCentro, height - altezzaRiga, width - larghezzaDestra - larghezzaCentro, height - 1);
        }

        //  per recuperare l'immagine del grafico corrente, utile per salvarla su file
        public Image getDiagramImage()
        {
            // define printable area	
            rect = pageSetup.PageSettings.Bounds;
            // Keeps 96.1% of the page bounds, which are in hundredths of an inch and become the
            // pixel size. A landscape page of 1100 x 850 becomes about 1057 x 816, so the bitmap
            // created next is 1057 x 756, leaving 60 px for the footer.
            rect.Width *= 0.961f;
            rect.Height *= 0.961f;

            // create canvas
            Bitmap image = new Bitmap((int)rect.Width, (int)rect.Height - 60, System.Drawing.Imaging.PixelFormat.Format24bppRgb);

            Graphics gr = Graphics.FromImage(image);

            gr.Clear(Color.White);


            // clone current graph and export it to image
            ZedGraphControl zcg = new ZedGraphControl();
            // A copy of the live pane is rendered in a throwaway control, so drawing at page size
            // does not resize or change the visible chart.
            zcg.GraphPane = new GraphPane(this.graph.GraphPane);
            zcg.Width = (int)rect.Width;
            zcg.Height = (int)rect.Height;

            zcg.Refresh();
            zcg.Update();

            // draw the image
            Image zcgImage = zcg.GetImage();
            // The clone's image is scaled into a rectangle 3 px wider and 57 px shorter, offset by
            // -3,-3. It therefore ends exactly at the bitmap's right and bottom edges, for example
            // at 756 px in height.
            gr.DrawImage(zcgImage, -3, -3, rect.Width + 3, (rect.Height - 57));
            zcgImage.Dispose();
            gr.Dispose();
            zcg.Dispose();

            // The footer uses the live title, the static info fields and the current time. The
            // intermediate bitmap is disposed, and the caller receives a separate bitmap.
            Image result = insertInfoRectangle(image, this.GraphControl.GraphPane.Title.Text, author, company, owner,
                version, fileName, System.DateTime.Now.ToString(), logo);
            image.Dispose();
            return result;
        }


        // draw an informative rectangle in a bitmap
        public static Bitmap insertInfoRectangle(Bitmap bmp, string title, string author, string company, string owner, string version, string fileName, string time, Bitmap logo)
        {
            // Returns a new bitmap 60 px taller than bmp, with bmp at the top and a framed footer
            // below it. To the left of a 150-px right column there are company and engineer lines
            // and a 20-px bottom row for fileName. The right column has three rows for owner,
            // version and time. For a 1057 x 756 input, the result is 1057 x 816, the column
            // starts at x=907, and its rows start at y=756, 777 and 797.
            int xLogo = 200;
            int rightRect = 150;
            int botRect = 60;
            int separatore = 20;

            int width = bmp.Width;
            int height = bmp.Height + botRect;
            Bitmap bmpRight = new Bitmap(width, height, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
            Graphics gr = Graphics.FromImage(bmpRight);

            Pen pen = new Pen(Color.Black, 1);


            gr.Clear(Color.White);
            gr.DrawImage(bmp, 0, 0);
            gr.DrawLine(pen, 1, 1, width - 1, 1);
            gr.DrawLine(pen, 1, 1, 1, height - 1);
            gr.DrawLine(pen, 1, height - 1, width - 1, height - 1);
            gr.DrawLine(pen, width - 1, 1, width - 1, height - 1);
            gr.DrawLine(pen, 1, height - botRect, width - 1, height - botRect);
            gr.DrawLine(pen, 1, height - separatore, width - rightRect, height - separatore);
            gr.DrawLine(pen, width - rightRect, height - (int)(botRect * 0.666), width - 1, height - (int)(botRect * 0.666));
            gr.DrawLine(pen, width - rightRect, height - (int)(botRect * 0.333), width - 1, height - (int)(botRect * 0.333));
            // Vertical divider at x=200 running from the footer top down to the fileName row.
            gr.DrawLine(pen, xLogo, height - botRect, xLogo, height - separatore);
            gr.DrawLine(pen, width - rightRect, height - botRect, width - rightRect, height - 1);

            Font font = new Font("Times New Roman", 9, FontStyle.Regular);
            gr.DrawString("Engineer: " + author, font, Brushes.Black, 6, height - botRect + 22);
            gr.DrawString("Company: " + company, font, Brushes.Black, 6, height - botRect + 2);
            gr.DrawString(fileName, font, Brushes.Black, 6, height - separatore + 2);
            Font smallFont = new Font("Times New Roman", 7, FontStyle.Regular);
            gr.DrawString(owner, smallFont, Brushes.Black, width - rightRect + 5, height - botRect + 3);
            gr.DrawString(version, smallFont, Brushes.Black, width - rightRect + 5, height - (int)(botRect * 0.666) + 3);
            gr.DrawString(time, smallFont, Brushes.Black, width - rightRect + 5, height - (int)(botRect * 0.333) + 3);

            Font titleFont = new Font("Times New Roman", 18, FontStyle.Regular);
            // The title starts to the left of the midpoint between the 200-px divider and the
            // right column, by the title's width measured in the 7-point font. For example, (200 +
            // 907) / 2 = 553 before that width is subtracted.
            gr.DrawString(title, titleFont, Brushes.Black, (xLogo + width - rightRect) / 2 - (int)gr.MeasureString(title, smallFont).Width, height - botRect + 8);
            return bmpRight;
        }


        /// <summary>
        /// Disposes the designer container before the base control.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Lays out the chart filling the top and a bottom strip holding the coordinate panel on
        /// the left and the Options/Title tabs on the right, then wires the control event handlers.
        /// valueX is read-only and disabled, so only valueY accepts input.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            this.panel1 = new System.Windows.Forms.Panel();
            this.panel3 = new System.Windows.Forms.Panel();
            this.graph = new ZedGraph.ZedGraphControl();
            this.panel2 = new Elegant.Ui.Panel();
            this.tabsOptions = new System.Windows.Forms.TabControl();
            this.tabOptions = new System.Windows.Forms.TabPage();
            this.fillEnvelope = new Elegant.Ui.CheckBox();
            this.print = new Elegant.Ui.Button();
            this.showEnvelope = new Elegant.Ui.CheckBox();
            this.save = new Elegant.Ui.Button();
            this.checkBox1 = new Elegant.Ui.CheckBox();
            this.visibility = new Elegant.Ui.CheckBox();
            this.preview = new Elegant.Ui.Button();
            this.chkShowMarkers = new Elegant.Ui.CheckBox();
            this.copy = new Elegant.Ui.Button();
            this.setup = new Elegant.Ui.Button();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.numFontSize = new Elegant.Ui.NumericUpDown();
            this.label4 = new Elegant.Ui.Label();
            this.tabSettings = new System.Windows.Forms.TabPage();
            this.label7 = new Elegant.Ui.Label();
            this.label5 = new Elegant.Ui.Label();
            this.txtTitle = new Elegant.Ui.TextBox();
            this.txtXTitle = new Elegant.Ui.TextBox();
            this.txtYTitle = new Elegant.Ui.TextBox();
            this.label6 = new Elegant.Ui.Label();
            this.panelCoordinates = new System.Windows.Forms.Panel();
            this.panel5 = new System.Windows.Forms.Panel();
            this.valueX = new Elegant.Ui.TextBox();
            this.lblSelectedPoint = new Elegant.Ui.Label();
            this.label2 = new Elegant.Ui.Label();
            this.valueY = new Elegant.Ui.TextBox();
            this.label3 = new Elegant.Ui.Label();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.cmbCurves = new Elegant.Ui.ComboBox();
            this.label1 = new Elegant.Ui.Label();
            this.panel1.SuspendLayout();
            this.panel3.SuspendLayout();
            this.panel2.SuspendLayout();
            this.tabsOptions.SuspendLayout();
            this.tabOptions.SuspendLayout();
            this.groupBox3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numFontSize)).BeginInit();
            this.tabSettings.SuspendLayout();
            this.panelCoordinates.SuspendLayout();
            this.panel5.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.panel3);
            this.panel1.Controls.Add(this.panel2);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(700, 500);
            this.panel1.TabIndex = 0;
            // 
            // panel3
            // 
            this.panel3.Controls.Add(this.graph);
            this.panel3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel3.Location = new System.Drawing.Point(0, 0);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(700, 407);
            this.panel3.TabIndex = 1;
            // 
            // graph
            // 
            this.graph.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange;
            this.graph.Dock = System.Windows.Forms.DockStyle.Fill;
            this.graph.EditButtons = System.Windows.Forms.MouseButtons.None;
            this.graph.IsAutoScrollRange = true;
            this.graph.IsShowPointValues = true;
            this.graph.IsSynchronizeXAxes = true;
            this.graph.IsSynchronizeYAxes = true;
            this.graph.Location = new System.Drawing.Point(0, 0);
            this.graph.Name = "graph";
            this.graph.ScrollGrace = 0;
            this.graph.ScrollMaxX = 0;
            this.graph.ScrollMaxY = 0;
            this.graph.ScrollMaxY2 = 0;
            this.graph.ScrollMinX = 0;
            this.graph.ScrollMinY = 0;
            this.graph.ScrollMinY2 = 0;
            this.graph.Size = new System.Drawing.Size(700, 407);
            this.graph.TabIndex = 1;
            this.graph.MouseDownEvent += new ZedGraph.ZedGraphControl.ZedMouseEventHandler(this.graph_MouseDownEvent);
            this.graph.MouseUpEvent += new ZedGraph.ZedGraphControl.ZedMouseEventHandler(this.graph_MouseUpEvent);
            this.graph.MouseMove += new System.Windows.Forms.MouseEventHandler(this.graph_MouseMove);
            this.graph.Click += new System.EventHandler(this.graph_Click);
            // 
            // panel2
            // 
            this.panel2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(213)))), ((int)(((byte)(228)))), ((int)(((byte)(242)))));
            this.panel2.Controls.Add(this.tabsOptions);
            this.panel2.Controls.Add(this.panelCoordinates);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel2.Id = "b8ee651d-6c2c-4566-b903-a33ee265fe02";
            this.panel2.Location = new System.Drawing.Point(0, 407);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(700, 93);
            this.panel2.TabIndex = 0;
            // 
            // tabsOptions
            // 
            this.tabsOptions.Controls.Add(this.tabOptions);
            this.tabsOptions.Controls.Add(this.tabSettings);
            this.tabsOptions.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabsOptions.Location = new System.Drawing.Point(315, 0);
            this.tabsOptions.Name = "tabsOptions";
            this.tabsOptions.SelectedIndex = 0;
            this.tabsOptions.Size = new System.Drawing.Size(385, 93);
            this.tabsOptions.TabIndex = 20;
            // 
            // tabOptions
            // 
            this.tabOptions.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(213)))), ((int)(((byte)(228)))), ((int)(((byte)(242)))));
            this.tabOptions.Controls.Add(this.fillEnvelope);
            this.tabOptions.Controls.Add(this.print);
            this.tabOptions.Controls.Add(this.showEnvelope);
            this.tabOptions.Controls.Add(this.save);
            this.tabOptions.Controls.Add(this.checkBox1);
            this.tabOptions.Controls.Add(this.visibility);
            this.tabOptions.Controls.Add(this.preview);
            this.tabOptions.Controls.Add(this.chkShowMarkers);
            this.tabOptions.Controls.Add(this.copy);
            this.tabOptions.Controls.Add(this.setup);
            this.tabOptions.Controls.Add(this.groupBox3);
            this.tabOptions.Location = new System.Drawing.Point(4, 22);
            this.tabOptions.Name = "tabOptions";
            this.tabOptions.Padding = new System.Windows.Forms.Padding(3);
            this.tabOptions.Size = new System.Drawing.Size(377, 67);
            this.tabOptions.TabIndex = 1;
            this.tabOptions.Text = "Options";
            // 
            // fillEnvelope
            // 
            this.fillEnvelope.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)
                        | System.Windows.Forms.AnchorStyles.None)));
            this.fillEnvelope.Enabled = false;
            this.fillEnvelope.Id = "7e4f4e9a-56f1-4c66-bbfa-dca5ad76e5db";
            this.fillEnvelope.Location = new System.Drawing.Point(214, 48);
            this.fillEnvelope.Name = "fillEnvelope";
            this.fillEnvelope.Size = new System.Drawing.Size(39, 16);
            this.fillEnvelope.TabIndex = 20;
            this.fillEnvelope.Text = "Fill";
            this.fillEnvelope.CheckedChanged += new System.EventHandler(this.fillEnvelope_CheckedChanged);
            // 
            // print
            // 
            this.print.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)
                        | System.Windows.Forms.AnchorStyles.None)));
            this.print.Id = "13c18ea5-4da9-48c7-8055-a941c999e321";
            this.print.Location = new System.Drawing.Point(315, 40);
            this.print.Name = "print";
            this.print.Size = new System.Drawing.Size(56, 18);
            this.print.TabIndex = 8;
            this.print.Text = "Print";
            this.print.Click += new System.EventHandler(this.print_Click);
            // 
            // showEnvelope
            // 
            this.showEnvelope.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)
                        | System.Windows.Forms.AnchorStyles.None)));
            this.showEnvelope.Enabled = false;
            this.showEnvelope.Id = "ec8beecc-e6bf-4a82-8954-50306a239575";
            this.showEnvelope.Location = new System.Drawing.Point(141, 48);
            this.showEnvelope.Name = "showEnvelope";
            this.showEnvelope.Size = new System.Drawing.Size(65, 16);
            this.showEnvelope.TabIndex = 19;
            this.showEnvelope.Text = "Envelope";
            this.showEnvelope.CheckedChanged += new System.EventHandler(this.showEnvelope_CheckedChanged);
            // 
            // save
            // 
            this.save.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)
                        | System.Windows.Forms.AnchorStyles.None)));
            this.save.Id = "4e202180-8db1-48aa-92a1-1eb89d73ba6e";
            this.save.Location = new System.Drawing.Point(263, 4);
            this.save.Name = "save";
            this.save.Size = new System.Drawing.Size(45, 27);
            this.save.TabIndex = 4;
            this.save.Text = "Save";
            this.save.Click += new System.EventHandler(this.save_Click);
            // 
            // checkBox1
            // 
            this.checkBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)
                        | System.Windows.Forms.AnchorStyles.None)));
            this.checkBox1.Id = "a186f52f-4add-4b8e-afbd-5efa5ff4f314";
            this.checkBox1.Location = new System.Drawing.Point(141, 0);
            this.checkBox1.Name = "checkBox1";
            this.checkBox1.Size = new System.Drawing.Size(94, 16);
            this.checkBox1.TabIndex = 18;
            this.checkBox1.Text = "Show Min/Max";
            this.checkBox1.CheckedChanged += new System.EventHandler(this.checkBox1_CheckedChanged);
            // 
            // visibility
            // 
            this.visibility.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)
                        | System.Windows.Forms.AnchorStyles.None)));
            this.visibility.Checked = true;
            this.visibility.CheckState = System.Windows.Forms.CheckState.Checked;
            this.visibility.Id = "f9047208-592f-4814-9733-aab50ee72320";
            this.visibility.Location = new System.Drawing.Point(141, 16);
            this.visibility.Name = "visibility";
            this.visibility.Size = new System.Drawing.Size(56, 16);
            this.visibility.TabIndex = 2;
            this.visibility.Text = "Visible";
            this.visibility.CheckedChanged += new System.EventHandler(this.visibility_CheckedChanged);
            // 
            // preview
            // 
            this.preview.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)
                        | System.Windows.Forms.AnchorStyles.None)));
            this.preview.Id = "df72fefe-235e-4a3c-b407-d14debed8dc8";
            this.preview.Location = new System.Drawing.Point(315, 22);
            this.preview.Name = "preview";
            this.preview.Size = new System.Drawing.Size(56, 18);
            this.preview.TabIndex = 7;
            this.preview.Text = "Preview";
            this.preview.Click += new System.EventHandler(this.preview_Click);
            // 
            // chkShowMarkers
            // 
            this.chkShowMarkers.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)
                        | System.Windows.Forms.AnchorStyles.None)));
            this.chkShowMarkers.Enabled = false;
            this.chkShowMarkers.Id = "cf3a43b1-8c8d-4ca9-bef3-a1270004755e";
            this.chkShowMarkers.Location = new System.Drawing.Point(141, 32);
            this.chkShowMarkers.Name = "chkShowMarkers";
            this.chkShowMarkers.Size = new System.Drawing.Size(94, 16);
            this.chkShowMarkers.TabIndex = 3;
            this.chkShowMarkers.Text = "Show Markers";
            this.chkShowMarkers.CheckedChanged += new System.EventHandler(this.chkShowMarkers_CheckedChanged);
            // 
            // copy
            // 
            this.copy.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)
                        | System.Windows.Forms.AnchorStyles.None)));
            this.copy.Id = "081b9f7e-c2f7-46af-b25f-f9958dd3d9d3";
            this.copy.Location = new System.Drawing.Point(263, 31);
            this.copy.Name = "copy";
            this.copy.Size = new System.Drawing.Size(45, 27);
            this.copy.TabIndex = 5;
            this.copy.Text = "Copy";
            this.copy.Click += new System.EventHandler(this.copy_Click);
            // 
            // setup
            // 
            this.setup.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)
                        | System.Windows.Forms.AnchorStyles.None)));
            this.setup.Id = "3a887f2a-9c4d-41aa-8ee7-570f224ab953";
            this.setup.Location = new System.Drawing.Point(315, 4);
            this.setup.Name = "setup";
            this.setup.Size = new System.Drawing.Size(56, 18);
            this.setup.TabIndex = 6;
            this.setup.Text = "Setup";
            this.setup.Click += new System.EventHandler(this.setup_Click);
            // 
            // groupBox3
            // 
            this.groupBox3.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)
                        | System.Windows.Forms.AnchorStyles.None)));
            this.groupBox3.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(213)))), ((int)(((byte)(228)))), ((int)(((byte)(242)))));
            this.groupBox3.Controls.Add(this.numFontSize);
            this.groupBox3.Controls.Add(this.label4);
            this.groupBox3.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(21)))), ((int)(((byte)(66)))), ((int)(((byte)(139)))));
            this.groupBox3.Location = new System.Drawing.Point(6, 1);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.Size = new System.Drawing.Size(128, 57);
            this.groupBox3.TabIndex = 17;
            this.groupBox3.TabStop = false;
            this.groupBox3.Text = "Legend";
            // 
            // numFontSize
            // 
            this.numFontSize.BackColor = System.Drawing.SystemColors.Window;
            this.numFontSize.DecimalPlaces = 1;
            this.numFontSize.EditorImage = null;
            this.numFontSize.EditorImageSize = new System.Drawing.Size(0, 0);
            this.numFontSize.Id = "c4ae925f-f799-44e8-a970-8b008f9b93b1";
            this.numFontSize.LabelText = "";
            this.numFontSize.Location = new System.Drawing.Point(7, 28);
            this.numFontSize.Maximum = new decimal(new int[] {
            20,
            0,
            0,
            0});
            this.numFontSize.Minimum = new decimal(new int[] {
            5,
            0,
            0,
            0});
            this.numFontSize.Name = "numFontSize";
            this.numFontSize.Size = new System.Drawing.Size(48, 21);
            this.numFontSize.TabIndex = 1;
            this.numFontSize.TextEditorWidth = 25;
            this.numFontSize.Value = new decimal(new int[] {
            10,
            0,
            0,
            0});
            this.numFontSize.ValueChanged += new System.EventHandler(this.numFontSize_ValueChanged);
            // 
            // label4
            // 
            this.label4.Id = "3f60f7b0-9da7-4b7e-ba7d-18cce1f2e179";
            this.label4.Location = new System.Drawing.Point(7, 15);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(44, 13);
            this.label4.TabIndex = 0;
            this.label4.Text = "Font Size";
            // 
            // tabSettings
            // 
            this.tabSettings.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(213)))), ((int)(((byte)(228)))), ((int)(((byte)(242)))));
            this.tabSettings.Controls.Add(this.label7);
            this.tabSettings.Controls.Add(this.label5);
            this.tabSettings.Controls.Add(this.txtTitle);
            this.tabSettings.Controls.Add(this.txtXTitle);
            this.tabSettings.Controls.Add(this.txtYTitle);
            this.tabSettings.Controls.Add(this.label6);
            this.tabSettings.Location = new System.Drawing.Point(4, 22);
            this.tabSettings.Name = "tabSettings";
            this.tabSettings.Padding = new System.Windows.Forms.Padding(3);
            this.tabSettings.Size = new System.Drawing.Size(377, 67);
            this.tabSettings.TabIndex = 0;
            this.tabSettings.Text = "Title";
            // 
            // label7
            // 
            this.label7.Id = "1080364b-8e69-44e5-a464-0fbba3cfe01a";
            this.label7.Location = new System.Drawing.Point(3, 6);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(21, 16);
            this.label7.TabIndex = 7;
            this.label7.Text = "Title";
            // 
            // label5
            // 
            this.label5.Id = "3f54050b-b5ee-4047-a5b6-f14c32058901";
            this.label5.Location = new System.Drawing.Point(3, 26);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(33, 13);
            this.label5.TabIndex = 2;
            this.label5.Text = "X Title";
            // 
            // txtTitle
            // 
            this.txtTitle.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtTitle.BackColor = System.Drawing.SystemColors.Control;
            this.txtTitle.Id = "dc1e51fc-00cf-4097-bd68-bd77fa7e80b9";
            this.txtTitle.LabelText = "";
            this.txtTitle.Location = new System.Drawing.Point(36, 1);
            this.txtTitle.Name = "txtTitle";
            this.txtTitle.Size = new System.Drawing.Size(426, 21);
            this.txtTitle.TabIndex = 6;
            this.txtTitle.TextEditorWidth = 420;
            this.txtTitle.TextChanged += new System.EventHandler(this.txtTitle_TextChanged);
            // 
            // txtXTitle
            // 
            this.txtXTitle.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtXTitle.BackColor = System.Drawing.SystemColors.Control;
            this.txtXTitle.Id = "a2db24da-4954-43dc-acf0-a5ec816a1087";
            this.txtXTitle.LabelText = "";
            this.txtXTitle.Location = new System.Drawing.Point(36, 21);
            this.txtXTitle.Name = "txtXTitle";
            this.txtXTitle.Size = new System.Drawing.Size(426, 21);
            this.txtXTitle.TabIndex = 3;
            this.txtXTitle.TextEditorWidth = 420;
            this.txtXTitle.TextChanged += new System.EventHandler(this.txtXTitle_TextChanged);
            // 
            // txtYTitle
            // 
            this.txtYTitle.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtYTitle.BackColor = System.Drawing.SystemColors.Control;
            this.txtYTitle.Id = "73cea4f7-215b-4399-adba-fcef3fa6aa99";
            this.txtYTitle.LabelText = "";
            this.txtYTitle.Location = new System.Drawing.Point(36, 41);
            this.txtYTitle.Name = "txtYTitle";
            this.txtYTitle.Size = new System.Drawing.Size(426, 21);
            this.txtYTitle.TabIndex = 4;
            this.txtYTitle.TextEditorWidth = 420;
            this.txtYTitle.TextChanged += new System.EventHandler(this.txtYTitle_TextChanged);
            // 
            // label6
            // 
            this.label6.Id = "0b052638-bc42-47b2-a822-7a100f9fed93";
            this.label6.Location = new System.Drawing.Point(3, 46);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(33, 13);
            this.label6.TabIndex = 5;
            this.label6.Text = "Y Title";
            // 
            // panelCoordinates
            // 
            this.panelCoordinates.Controls.Add(this.panel5);
            this.panelCoordinates.Controls.Add(this.groupBox2);
            this.panelCoordinates.Dock = System.Windows.Forms.DockStyle.Left;
            this.panelCoordinates.Location = new System.Drawing.Point(0, 0);
            this.panelCoordinates.Name = "panelCoordinates";
            this.panelCoordinates.Size = new System.Drawing.Size(315, 93);
            this.panelCoordinates.TabIndex = 21;
            // 
            // panel5
            // 
            this.panel5.Controls.Add(this.valueX);
            this.panel5.Controls.Add(this.lblSelectedPoint);
            this.panel5.Controls.Add(this.label2);
            this.panel5.Controls.Add(this.valueY);
            this.panel5.Controls.Add(this.label3);
            this.panel5.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel5.Location = new System.Drawing.Point(0, 0);
            this.panel5.Name = "panel5";
            this.panel5.Size = new System.Drawing.Size(315, 30);
            this.panel5.TabIndex = 17;
            // 
            // valueX
            // 
            this.valueX.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.None)));
            this.valueX.BackColor = System.Drawing.SystemColors.Control;
            this.valueX.Enabled = false;
            this.valueX.Id = "ce35678d-3bc0-49d8-ac2b-f3c95188bf83";
            this.valueX.LabelText = "";
            this.valueX.Location = new System.Drawing.Point(56, 2);
            this.valueX.Name = "valueX";
            this.valueX.ReadOnly = true;
            this.valueX.Size = new System.Drawing.Size(63, 21);
            this.valueX.TabIndex = 12;
            this.valueX.Text = "0";
            this.valueX.TextEditorWidth = 57;
            // 
            // lblSelectedPoint
            // 
            this.lblSelectedPoint.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.None)));
            this.lblSelectedPoint.Id = "ca63baff-7d03-431a-a9cc-5e9a27f4c0ad";
            this.lblSelectedPoint.Location = new System.Drawing.Point(6, 5);
            this.lblSelectedPoint.Name = "lblSelectedPoint";
            this.lblSelectedPoint.Size = new System.Drawing.Size(38, 18);
            this.lblSelectedPoint.TabIndex = 0;
            this.lblSelectedPoint.Text = "Current";
            // 
            // label2
            // 
            this.label2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.None)));
            this.label2.Id = "40f4fd1f-2f22-4e8f-a851-ca77c32429f3";
            this.label2.Location = new System.Drawing.Point(131, 6);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(10, 16);
            this.label2.TabIndex = 14;
            this.label2.Text = "Y";
            // 
            // valueY
            // 
            this.valueY.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.None)));
            this.valueY.BackColor = System.Drawing.SystemColors.Window;
            this.valueY.Id = "a88a26e3-113d-4b69-a96b-844a56ef212e";
            this.valueY.LabelText = "";
            this.valueY.Location = new System.Drawing.Point(142, 2);
            this.valueY.Name = "valueY";
            this.valueY.Size = new System.Drawing.Size(63, 21);
            this.valueY.TabIndex = 13;
            this.valueY.Text = "0";
            this.valueY.TextEditorWidth = 57;
            this.valueY.KeyUp += new System.Windows.Forms.KeyEventHandler(this.valueY_KeyUp);
            // 
            // label3
            // 
            this.label3.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.None)));
            this.label3.Id = "3c5905f6-d646-42cf-9a10-979b0e655a2c";
            this.label3.Location = new System.Drawing.Point(45, 5);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(10, 16);
            this.label3.TabIndex = 16;
            this.label3.Text = "X";
            // 
            // groupBox2
            // 
            this.groupBox2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(213)))), ((int)(((byte)(228)))), ((int)(((byte)(242)))));
            this.groupBox2.Controls.Add(this.cmbCurves);
            this.groupBox2.Controls.Add(this.label1);
            this.groupBox2.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.groupBox2.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(21)))), ((int)(((byte)(66)))), ((int)(((byte)(139)))));
            this.groupBox2.Location = new System.Drawing.Point(0, 39);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(315, 54);
            this.groupBox2.TabIndex = 15;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Curve";
            // 
            // cmbCurves
            // 
            this.cmbCurves.BackColor = System.Drawing.SystemColors.Window;
            this.cmbCurves.Dock = System.Windows.Forms.DockStyle.Fill;
            this.cmbCurves.DrawMode = System.Windows.Forms.DrawMode.Normal;
            this.cmbCurves.DroppedDown = false;
            this.cmbCurves.FormatInfo = null;
            this.cmbCurves.FormatString = "";
            this.cmbCurves.FormattingEnabled = true;
            this.cmbCurves.Id = "ef9ad3c7-e8b3-4361-b0b4-b4de22af51dd";
            this.cmbCurves.LabelText = "";
            this.cmbCurves.Location = new System.Drawing.Point(3, 29);
            this.cmbCurves.Name = "cmbCurves";
            this.cmbCurves.Size = new System.Drawing.Size(309, 21);
            this.cmbCurves.Sorted = false;
            this.cmbCurves.TabIndex = 1;
            this.cmbCurves.TextEditorWidth = 175;
            this.cmbCurves.SelectedIndexChanged += new System.EventHandler(this.cmbCurves_SelectedIndexChanged);
            // 
            // label1
            // 
            this.label1.Dock = System.Windows.Forms.DockStyle.Top;
            this.label1.Id = "eb76ffc7-5c0a-4311-8c20-77c7a31a557e";
            this.label1.Location = new System.Drawing.Point(3, 16);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(309, 13);
            this.label1.TabIndex = 2;
            this.label1.Text = "Select a curve";
            // 
            // CorrelationValuePicker
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panel1);
            this.MinimumSize = new System.Drawing.Size(300, 200);
            this.Name = "CorrelationValuePicker";
            this.Size = new System.Drawing.Size(700, 500);
            this.panel1.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.tabsOptions.ResumeLayout(false);
            this.tabOptions.ResumeLayout(false);
            this.groupBox3.ResumeLayout(false);
            this.groupBox3.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numFontSize)).EndInit();
            this.tabSettings.ResumeLayout(false);
            this.tabSettings.PerformLayout();
            this.panelCoordinates.ResumeLayout(false);
            this.panel5.ResumeLayout(false);
            this.panel5.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.ResumeLayout(false);

        }
    }
}
