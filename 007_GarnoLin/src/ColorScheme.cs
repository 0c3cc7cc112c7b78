using System;
using System.Collections.Generic;
using GarnoLin.Data;

namespace GarnoLin
{
    /// <summary>
    /// The colour of each event under the chosen scheme. The colours per key come from
    /// tblSetupSchedulerColor (SchedularColorSetupDAO.GetSetupColor).
    /// </summary>
    public class ColorScheme
    {
        private const int WHITE = 16777215;

        private Enums.ColorSchemeEnum _ColorSchema = Enums.ColorSchemeEnum.Custom;

        public Enums.ColorSchemeEnum ColorSchema
        {
            get { return _ColorSchema; }
            set { _ColorSchema = value; }
        }

        /// <summary>
        /// The column of uspGetScheduler whose value is the colour key under the current scheme.
        /// </summary>
        public string ColorKey
        {
            get
            {
                switch (_ColorSchema)
                {
                    case Enums.ColorSchemeEnum.By_Class: return "CClass";
                    case Enums.ColorSchemeEnum.By_Type: return "CTypeRef";
                    case Enums.ColorSchemeEnum.By_JobType: return "CJobTypeRef";
                    case Enums.ColorSchemeEnum.By_TimeStamp: return "TimeStampValue";
                    default: return "SchedColorCategory";
                }
            }
        }

        /// <summary>
        /// The colour set up for the key; white for a key with no colour.
        /// </summary>
        public int CreateColor(string key, SortedDictionary<string, int> setupColor)
        {
            int color;
            if (key != null && setupColor != null && setupColor.TryGetValue(key, out color))
            {
                return color;
            }
            return WHITE;
        }

        /// <summary>
        /// The colour of one event: its own colour (custom), its time-stamp state, or the colour of
        /// its class, type or job type.
        /// </summary>
        public int SchedColor(EventData data, SortedDictionary<string, int> setupColor)
        {
            switch (_ColorSchema)
            {
                case Enums.ColorSchemeEnum.By_Class: return CreateColor(data.CClass, setupColor);
                case Enums.ColorSchemeEnum.By_Type: return CreateColor(data.CType, setupColor);
                case Enums.ColorSchemeEnum.By_JobType: return CreateColor(data.CJobType, setupColor);
                case Enums.ColorSchemeEnum.By_TimeStamp: return data.TimeStampColor;
                default: return data.SchedColor;
            }
        }
    }
}
