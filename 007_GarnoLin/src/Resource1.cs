using System.Drawing;

namespace GarnoLin
{
    /// <summary>
    /// The icons events show (CalendarDriver.LoadIcons). The .ico files in Resources\ are blank
    /// placeholders for the original art; they are embedded in the assembly.
    /// </summary>
    internal class Resource1
    {
        private static Icon Load(string name)
        {
            return new Icon(typeof(Resource1).Assembly.GetManifestResourceStream("GarnoLin.Resources." + name + ".ico"));
        }

        internal static Icon CallAhead { get { return Load("CallAhead"); } }
        internal static Icon Confirmed { get { return Load("Confirmed"); } }
        internal static Icon Link { get { return Load("Link"); } }
        internal static Icon RedFlag { get { return Load("RedFlag"); } }
        internal static Icon Call { get { return Load("Call"); } }
        internal static Icon Reminder { get { return Load("Reminder"); } }
        internal static Icon History { get { return Load("History"); } }
    }
}
