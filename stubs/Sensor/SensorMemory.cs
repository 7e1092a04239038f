// Stand-in for a CO2 sensor's two memories, EEPROM and RAM (a device that is not here). They are
// filled from an image file and hold whatever is written to them while the program runs.
// Image lines look like "EEPROM 0210: 30 00 00 00 0E 10" or "RAM 0020: 00 01": the memory, the hex
// address and the hex bytes from there on. '#' starts a comment; bytes not listed are 0.
using System;
using System.IO;

public class SensorMemory
{
    public readonly byte[] Eeprom = new byte[65536];
    public readonly byte[] Ram = new byte[65536];

    public static SensorMemory Load(string path)
    {
        var memory = new SensorMemory();
        foreach (string raw in File.ReadAllLines(path))
        {
            string line = raw.Split('#')[0].Trim();
            if (line.Length == 0) continue;
            string[] head = line.Split(':');
            string[] where = head[0].Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
            byte[] target = where[0].ToUpperInvariant() == "EEPROM" ? memory.Eeprom : memory.Ram;
            int address = Convert.ToInt32(where[1], 16);
            foreach (string hex in head[1].Split((char[])null, StringSplitOptions.RemoveEmptyEntries))
                target[address++] = Convert.ToByte(hex, 16);
        }
        return memory;
    }

    public byte[] Read(bool eeprom, int address, int count)
    {
        lock (this)
        {
            var data = new byte[count];
            Array.Copy(eeprom ? Eeprom : Ram, address, data, 0, count);
            return data;
        }
    }

    public void Write(bool eeprom, int address, byte[] data, int offset, int count)
    {
        lock (this) Array.Copy(data, offset, eeprom ? Eeprom : Ram, address, count);
    }
}
