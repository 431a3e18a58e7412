/*
 * Builds a list of 1-Wire ROM addresses from an acknowledgement's data, eight bytes per sensor,
 * and maps them to display names through a caller-supplied table keyed by each address's string
 * form.
 */
namespace Packets.DigitalNetworkModules
{
    using System;
    using System.Collections.Generic;

    public class OneWireSensorRomResponse
    {
        public Acknowledgement Ack { get; private set; }
        public RomAddress1Wire[] Sensors { get; private set; }

        public string[] RomNames1Wire(Dictionary<string, string> table)
        {
            // With a null table the array comes back with every entry null; otherwise each sensor
            // missing from the table gets a one-based fallback such as "Temperature 3".
            var romNames = new string[Sensors.Length];

            if(table != null)
            {
                for(int i = 0; i < Sensors.Length; i++)
                {
                    if(table.ContainsKey(Sensors[i].ToString()))
                    {
                        romNames[i] = table[Sensors[i].ToString()];
                    }
                    else
                    {
                        romNames[i] = String.Format("Temperature {0}", i + 1);
                    }
                }
            }

            return romNames;
        }

        public OneWireSensorRomResponse()
        {
            Ack = new Acknowledgement();
            Sensors = new RomAddress1Wire[0];
        }

        public OneWireSensorRomResponse(Acknowledgement a)
        {
            Ack = a;
            // Integer division drops any trailing bytes short of a full ROM; for example,
            // DataLength 20 yields two sensors, copied from buffer offsets 4 and 12.
            var sensorCount = a.DataLength / 8;
            Sensors = new RomAddress1Wire[sensorCount];

            for (int i = 0; i < Sensors.Length; i++)
            {
                var rom = new byte[8];
                Array.Copy(a.Buffer, 4 + (i * 8), rom, 0, rom.Length);

                Sensors[i] = new RomAddress1Wire(rom);
            }
        }
    }
}
