// Tests of correlationControl through its own code: a value is picked on a correlation curve
// as the soil estimator forms let a user do it (type Y, press Enter; or hover the graph), and the
// diagram image that its copy, save and print buttons take.
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using correlationControl;
using Xunit;

public class CorrelationValuePickerTests
{
    static T Field<T>(object o, string name) =>
        (T)o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Public).GetValue(o);

    static CorrelationValuePicker Picker()
    {
        var cvp = new CorrelationValuePicker("Bolton", "DR (%)", "Fpeak - Fcv") { Size = new Size(600, 400) };
        cvp.addCurve(new GraphCurve("Plane-strain", Color.Red, new double[] { 0, 20, 40, 60, 80, 100 }, new double[] { 0, 2, 4, 8, 12, 16 }));
        cvp.addCurve(new GraphCurve("Triaxial", Color.OrangeRed, new double[] { 0, 20, 40, 60, 80, 100 }, new double[] { 0, 0, 2.5, 5, 7.5, 10 }));
        return cvp;
    }

    [Fact]
    public void TypedValueIsPickedOnTheSelectedCurve()
    {
        using (var cvp = Picker())
        {
            var curves = Field<Elegant.Ui.ComboBox>(cvp, "cmbCurves");
            Assert.Equal(2, curves.Items.Count);
            curves.SelectedIndex = 1;
            var valueY = Field<Elegant.Ui.TextBox>(cvp, "valueY");
            valueY.Text = "5.4";
            typeof(Control).GetMethod("OnKeyUp", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(valueY, new object[] { new KeyEventArgs(Keys.Return) });
            // The nearest Y of the Triaxial curve is 5, at DR 60.
            Assert.Equal(60, cvp.SelectedXValue);
            Assert.Equal(5, cvp.SelectedYValue);
            Assert.Equal("60.00", Field<Elegant.Ui.TextBox>(cvp, "valueX").Text);
        }
    }

    [Fact]
    public void DiagramImageForCopySaveAndPrintFillsThePage()
    {
        using (var cvp = Picker())
        {
            Image image = cvp.getDiagramImage();
            // The page area scaled to 96.1 percent: the chart 60 rows shorter, then the 60-row block.
            Rectangle page = Field<PageSetupDialog>(cvp, "pageSetup").PageSettings.Bounds;
            Assert.Equal((int)(page.Width * 0.961f), image.Width);
            Assert.Equal((int)(page.Height * 0.961f), image.Height);
        }
    }

    [Fact]
    public void KeysOtherThanEnterPickNothing()
    {
        using (var cvp = Picker())
        {
            Field<Elegant.Ui.ComboBox>(cvp, "cmbCurves").SelectedIndex = 0;
            var valueY = Field<Elegant.Ui.TextBox>(cvp, "valueY");
            valueY.Text = "8";
            typeof(Control).GetMethod("OnKeyUp", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(valueY, new object[] { new KeyEventArgs(Keys.D8) });
            Assert.Equal(0, cvp.SelectedXValue);
        }
    }
}
