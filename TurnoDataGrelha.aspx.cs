/*
 * Colours the page's start-day check boxes to match their ticked state. Each box posts its own
 * text and a code of 255 when ticked or 0 when not to ChkDiaIniCor. That method scans the 31 boxes
 * ChkDiaIni1 to ChkDiaIni31 in order and recolours the first one whose text contains the given
 * string: red for 255, black for any other code. No state is kept between postbacks apart from the
 * colours the controls already hold. Boxes that don't match are left unchanged.
 */
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Microsoft.VisualBasic;

public partial class TurnoDataGrelha : System.Web.UI.Page {
    /// <summary>
    /// Sets the fore colour of one start-day box, chosen by text. strDia is matched as a substring
    /// of each box's Text, not by equality. The else-if chain stops at the first hit, so if several
    /// boxes contain the string, only the lowest-numbered one is recoloured. If no box's text
    /// contains it, nothing changes. lngCor works as a flag: exactly 255 gives red, and any other
    /// value, including 0 or a negative number, gives black.
    /// </summary>
    protected void ChkDiaIniCor(string strDia, long lngCor) {
        // Strings.InStr returns the 1-based position of strDia within the box text, or 0 when it
        // is absent. Any non-zero result therefore means the text contains the string.
        // CompareMethod.Binary makes the comparison ordinal and case-sensitive. As an example, if
        // the posted text is "5" and ChkDiaIni5.Text is "5", the chain reaches the fifth branch
        // and recolours that box, provided none of boxes 1 to 4 has text containing "5".
        if (Strings.InStr(ChkDiaIni1.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni1.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
            else if (Strings.InStr(ChkDiaIni2.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni2.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni3.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni3.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni4.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni4.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni5.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni5.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni6.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni6.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni7.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni7.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni8.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni8.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni9.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni9.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni10.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni10.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni11.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni11.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni12.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni12.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni13.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni13.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni14.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni14.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni15.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni15.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni16.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni16.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni17.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni17.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni18.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni18.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni19.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni19.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni20.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni20.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni21.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni21.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni22.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni22.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni23.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni23.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni24.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni24.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni25.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni25.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni26.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni26.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni27.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni27.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni28.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni28.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni29.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni29.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni30.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni30.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
        else if (Strings.InStr(ChkDiaIni31.Text, strDia, CompareMethod.Binary) != 0) ChkDiaIni31.ForeColor = lngCor == 255 ? System.Drawing.Color.Red : System.Drawing.Color.Black;
        
    }

    /// <summary>Each start-day check box posts back when ticked or unticked: red when ticked, black when not.</summary>
    protected void ChkDiaIni_CheckedChanged(object sender, System.EventArgs e) {
        // The cast assumes this handler is wired only to CheckBox controls. Any other sender type
        // would throw InvalidCastException here.
        CheckBox box = (CheckBox)sender;
        // Passing the sender's own text is how ChkDiaIniCor finds the box to recolour, since it
        // receives no control reference. Checked maps to 255, the one value that yields red.
        // Unchecked maps to 0, which yields black. For example, ticking a box whose text is "14"
        // calls ChkDiaIniCor("14", 255).
        ChkDiaIniCor(box.Text, box.Checked ? 255 : 0);
    }
}
