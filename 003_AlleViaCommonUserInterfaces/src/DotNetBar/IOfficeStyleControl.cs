/*
 * A disposable control that exposes Apply2007Style to apply its 2007 styling.
 */
namespace AlleVia.Common.UserInterfaces.DotNetBar
{
    public interface IOfficeStyleControl : System.IDisposable
    {
        void Apply2007Style();
    }
}
