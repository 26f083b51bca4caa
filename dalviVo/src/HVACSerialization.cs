/*
 * Lists thirteen concrete HVAC types and appends them after a caller's type array; AddTypes reads
 * TypesList once and copies both arrays into a new one.
 */
using System;

namespace dalviVo
{
    public static class HVACSerialization
    {
        public static Type[] TypesList
        {
            get
            {
                // A new array is built on every read, so changing a returned array never affects
                // later calls.
                return new[]{
                    typeof(HVACAppserver),
                    typeof(HVACController),
                    typeof(HVACMachine),
                    typeof(HVACSensor),
                    typeof(HVACValve),
                    typeof(HVACMeasure),
                    typeof(HVACActuator),
                    typeof(HVACGenericSignal),
                    typeof(HVACFanCoil),
                    typeof(HVACJollyDevice),
                    typeof(HVACProject),
                    typeof(HVACView.HVACContainerView),
                    typeof(HVACView.HVACContainerViewConnection)
                };
            }
        }

        public static Type[] AddTypes(Type[] source)
        {
            var list = TypesList;
            // Example: a 2-element source yields 15 entries, source at indexes 0-1 and the list at
            // 2-14; duplicates are kept.
            Type[] rv = new Type[source.Length + list.Length];
            Array.Copy(source, rv, source.Length);
            Array.Copy(list, 0, rv, source.Length, list.Length);
            return rv;
        }
    }

}
