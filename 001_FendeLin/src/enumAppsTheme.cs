/*
 * Lists the two app themes. By declaration order, Dark is 0 and Light is 1.
 */
namespace FendeLin
{
    public enum enumAppsTheme
    {
        Dark,
        Light
    }
}
