/*
 * Colours the page's 31 start-day check boxes, ChkDiaIni1 to ChkDiaIni31, according to whether
 * they are ticked. The shared CheckedChanged handler takes the text and checked state of the box
 * that raised the event and passes them to ChkDiaIniCor. ChkDiaIniCor finds a box by searching the
 * boxes' texts for that text and sets that box's ForeColor. No state is kept between calls. Each
 * event recolours at most one box, and every other box keeps the colour it already had.
 */
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.SqlClient;
using Microsoft.VisualBasic;

public partial class HorariosPessoalDataVigor : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState
{
    /// <summary>
    /// Recolours one start-day box, chosen by a text search. The boxes are tested in order from 1
    /// to 31, and the first whose Text contains strDia is changed, after which the else-if chain
    /// stops. lngCor acts as a flag: exactly 255 gives red, and any other value gives black,
    /// whether that is 0 or some other number such as 256.
    /// </summary>
    protected void ChkDiaIniCor(string strDia, long lngCor)
    {
        // Strings.InStr returns the 1-based position of strDia within the text, or 0 when it is
        // absent, so any non-zero result counts as a match. CompareMethod.Binary makes the
        // comparison case-sensitive. Because the test is containment and not equality, an earlier
        // box whose text merely includes strDia is chosen ahead of later boxes. For example, if
        // the texts were "1" and "11", a search for "1" would stop at the first box.
        if (Strings.InStr(ChkDiaIni1.Text, strDia, CompareMethod.Binary) != 0)
        {
            // The same pattern repeats in every branch below, so a change to the colour rule must
            // be made in all 31 places.
            ChkDiaIni1.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni2.Text, strDia, CompareMethod.Binary) != 0)
        {
            // Reached only when no earlier box's text contained strDia. The same first-match-wins
            // rule applies to every later branch.
            ChkDiaIni2.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni3.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni3.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni4.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni4.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni5.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni5.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni6.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni6.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni7.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni7.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni8.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni8.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni9.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni9.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni10.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni10.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni11.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni11.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni12.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni12.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni13.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni13.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni14.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni14.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni15.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni15.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni16.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni16.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni17.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni17.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni18.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni18.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni19.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni19.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni20.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni20.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni21.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni21.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni22.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni22.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni23.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni23.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni24.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni24.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni25.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni25.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni26.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni26.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni27.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni27.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni28.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni28.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni29.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni29.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni30.Text, strDia, CompareMethod.Binary) != 0)
        {
            ChkDiaIni30.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
        else if (Strings.InStr(ChkDiaIni31.Text, strDia, CompareMethod.Binary) != 0)
        {
            // This is the last branch and has no trailing else. A strDia found in none of the 31
            // texts therefore leaves every box's colour as it was, with no error or other signal.
            ChkDiaIni31.ForeColor = lngCor == 255L ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        }
    }

    /// <summary>Each start-day check box posts back when ticked or unticked: red when ticked, black when not.</summary>
    protected void ChkDiaIni_CheckedChanged(object sender, System.EventArgs e)
    {
        // This handler is shared by all the start-day boxes, so sender identifies which one
        // changed. The direct cast throws InvalidCastException if the handler is wired to a
        // control that is not a CheckBox.
        CheckBox box = (CheckBox)sender;
        // Checked is mapped to 255 or 0, the two cases ChkDiaIniCor tells apart, and the int
        // widens implicitly to long. The box's own Text becomes the search key. The box recoloured
        // is therefore the first whose text contains that key, which is the sender itself only
        // when no earlier box's text includes it.
        ChkDiaIniCor(box.Text, box.Checked ? 255 : 0);
    }
}
