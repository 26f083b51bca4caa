/*
 * Stores fan-coil records keyed by integer id, holding actuator voltage and type, tube count, a
 * busMask field, model and relay descriptions, a XAML string, a CAD code and an obsolete flag.
 */
using System.Collections.Generic;

namespace dalviVo
{
    public class TeHvacFanCoil
    {
        public int pri;
        public int actTens;
        public int tubes;  // 0 - 2 - 4
        public ActuatorType actType;  // On/Off - PWM/PPM - 0...10V
        public string fanCommand;
        public HvacBus busMask;
        public string localControl;
        public string model;
        public string relaisModel;
        public string desc;
        public string relaisDesc;
        public string descLong;
        public string integratedSensor;
        public string xaml;
        public string cadcode;
        public string techSpecTag;
        /// <summary>
        /// Entries marked obsolete stay in the dictionary, and nothing here filters them out.
        /// </summary>
        public bool obsolete;
    }

    public class TtHvacFanCoil : Dictionary<int, TeHvacFanCoil>
    {
        public TtHvacFanCoil() : base()
        { }
    }
}
