/*
 * Opens each date page in a new Site session and raises one day check box's postback by naming it
 * in __EVENTTARGET. Posting the box as "on" ticks it, and null drops it from the form, as an
 * unticked box is. Site.Red then shows which box spans are red, and an unticked box is expected in
 * a black span.
 */
using Xunit;

public class DayCheckBoxTests
{
    [Fact]
    public void TurnoDataGrelha_TickingAStartDayColoursThatBoxOnly_AndUntickingMakesItBlack()
    {
        Site site = new Site();
        site.Get("TurnoDataGrelha.aspx");
        site.Post("__EVENTTARGET", "ChkDiaIni11", "ChkDiaIni11", "on");
        Assert.Equal(new[] { "ChkDiaIni11" }, site.Red());
        site.Post("__EVENTTARGET", "ChkDiaIni11", "ChkDiaIni11", null);
        Assert.Empty(site.Red());
        Assert.Contains("<span style=\"color:Black;\"><input id=\"ChkDiaIni11\"", site.Html);
    }

    [Fact]
    public void TurnoDataGrelha_TickingEndDay1ColoursEndBox1Only_NotTheBoxesWhoseCaptionsAlsoHold1()
    {
        Site site = new Site();
        site.Get("TurnoDataGrelha.aspx");
        site.Post("__EVENTTARGET", "ChkDiaFim1", "ChkDiaFim1", "on");
        // Red must return exactly this one id, so a box such as ChkDiaIni11 or ChkDiaFim11 that is
        // coloured too makes the test fail.
        Assert.Equal(new[] { "ChkDiaFim1" }, site.Red());
    }

    [Fact]
    public void HorariosPessoalDataVigor_TickingADayColoursIt_AndUntickingMakesItBlack()
    {
        Site site = new Site();
        site.Get("HorariosPessoalDataVigor.aspx");
        site.Post("__EVENTTARGET", "ChkDiaIni5", "ChkDiaIni5", "on");
        Assert.Equal(new[] { "ChkDiaIni5" }, site.Red());
        site.Post("__EVENTTARGET", "ChkDiaIni5", "ChkDiaIni5", null);
        Assert.Empty(site.Red());
        Assert.Contains("<span style=\"color:Black;\"><input id=\"ChkDiaIni5\"", site.Html);
    }
}
