/*
 * Stores three boolean flags and an integer in a data contract that keeps shared object
 * references, all set by one constructor.
 */
using System.Runtime.Serialization;

namespace VelbeTro
{
    [DataContract(IsReference = true)]
    public class CanLine
    {
        [DataMember] public int In;
        [DataMember] public bool[] questions = new bool[3];

        public CanLine(bool q1, bool q2, bool q3, int _In)
        {
            questions[0] = q1;
            questions[1] = q2;
            questions[2] = q3;
            In = _In;
        }
    }
}
