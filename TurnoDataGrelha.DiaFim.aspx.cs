/*
 * Marks an end-day check box red when it is ticked and black when it is not. When a box posts
 * back, the handler passes the box's own text and a colour code to ChkDiaFimCor. ChkDiaFimCor then
 * searches the 31 end-day boxes for the first one whose text contains that string and recolours
 * only that box. No state is kept between calls: each postback recolours at most one box from the
 * current check state.
 */
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Microsoft.VisualBasic;

public partial class TurnoDataGrelha : System.Web.UI.Page
{
    /// <summary>
    /// Scans ChkDiaFim1 through ChkDiaFim31 strictly in that order, and the first box whose Text
    /// contains strDia is the only one recoloured. lngCor works as a flag: exactly 255 gives red,
    /// and any other value, including 0 or a negative number, gives black.
    /// </summary>
    protected void ChkDiaFimCor(string strDia, long lngCor)
    {

        // Strings.InStr returns the 1-based position of strDia in the text, or 0 when it is
        // absent, so any nonzero result means a match. Matching is by containment, not equality.
        // For example, if an earlier box were labelled "11", a strDia of "1" would match that box
        // and colour it, and a later box labelled "1" would be left unchanged.
        if (Strings.InStr(ChkDiaFim1.Text, strDia) != 0)
        {
            // The ternary is needed because ForeColor takes a System.Drawing.Color and not the
            // numeric code. With lngCor 255 the box turns red, and with 0 it turns black.
            ChkDiaFim1.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim2.Text, strDia) != 0)
        {
            ChkDiaFim2.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim3.Text, strDia) != 0)
        {
            ChkDiaFim3.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim4.Text, strDia) != 0)
        {
            ChkDiaFim4.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim5.Text, strDia) != 0)
        {
            ChkDiaFim5.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim6.Text, strDia) != 0)
        {
            ChkDiaFim6.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim7.Text, strDia) != 0)
        {
            ChkDiaFim7.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim8.Text, strDia) != 0)
        {
            ChkDiaFim8.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim9.Text, strDia) != 0)
        {
            ChkDiaFim9.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim10.Text, strDia) != 0)
        {
            ChkDiaFim10.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim11.Text, strDia) != 0)
        {
            ChkDiaFim11.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim12.Text, strDia) != 0)
        {
            ChkDiaFim12.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim13.Text, strDia) != 0)
        {
            ChkDiaFim13.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim14.Text, strDia) != 0)
        {
            // The same test repeats unchanged for each box, so adding or renaming a box means
            // adding or editing its branch here in the right place. The order of the branches
            // decides which box wins when several texts contain strDia.
            ChkDiaFim14.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim15.Text, strDia) != 0)
        {
            ChkDiaFim15.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim16.Text, strDia) != 0)
        {
            ChkDiaFim16.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim17.Text, strDia) != 0)
        {
            ChkDiaFim17.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim18.Text, strDia) != 0)
        {
            ChkDiaFim18.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim19.Text, strDia) != 0)
        {
            ChkDiaFim19.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim20.Text, strDia) != 0)
        {
            ChkDiaFim20.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim21.Text, strDia) != 0)
        {
            ChkDiaFim21.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim22.Text, strDia) != 0)
        {
            ChkDiaFim22.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim23.Text, strDia) != 0)
        {
            ChkDiaFim23.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim24.Text, strDia) != 0)
        {
            ChkDiaFim24.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim25.Text, strDia) != 0)
        {
            ChkDiaFim25.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim26.Text, strDia) != 0)
        {
            ChkDiaFim26.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim27.Text, strDia) != 0)
        {
            ChkDiaFim27.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim28.Text, strDia) != 0)
        {
            ChkDiaFim28.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim29.Text, strDia) != 0)
        {
            ChkDiaFim29.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim30.Text, strDia) != 0)
        {
            ChkDiaFim30.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaFim31.Text, strDia) != 0)
        {
            // This is the last branch, and there is no final else. If no box text contains strDia,
            // the method returns without changing any colour and without signalling that nothing
            // matched.
            ChkDiaFim31.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
    }

    /// <summary>Each end-day check box posts back when ticked or unticked: red when ticked, black when not.</summary>
    protected void ChkDiaFim_CheckedChanged(object sender, System.EventArgs e)
    {
        // The cast assumes the handler is attached only to CheckBox controls. Any other sender
        // type throws InvalidCastException before any colouring happens.
        CheckBox box = (CheckBox)sender;
        // The box's own Text is used as the search key, so the colour lands on the box that raised
        // the event only when no earlier box's text also contains that text. Checked maps to 255
        // (red) and unchecked maps to 0 (black).
        ChkDiaFimCor(box.Text, box.Checked ? 255 : 0);
    }
}
