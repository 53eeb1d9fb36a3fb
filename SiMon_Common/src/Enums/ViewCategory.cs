/*
 * Eight view categories, numbered implicitly from Home (0) to Simulation (7).
 */
namespace SiMon_Common.Enums
{
    public enum ViewCategory
    {
        Home,
        Control,
        Pathfinding,
        Tooling,
        MacroEditor,
        Resources,
        Tests,
        Simulation
    }
}
