// Stand-in for a CO2 sensor on a serial line (a device that is not here). It plays one sensor from
// an image file (see SensorMemory.cs) and speaks the UART protocol on standard input and output,
// so that socat can put it behind a pty (see ../serial-sensor.sh):
//   read:  FE 44|46 addrHi addrLo n crcLo crcHi        answer: FE cmd n data... crcLo crcHi
//   write: FE 41|43 addrHi addrLo n data... crcLo crcHi answer: FE cmd 00
// 44 and 41 are RAM, 46 and 43 EEPROM. A packet whose CRC-16 is wrong gets no answer.
using System;
using System.IO;

public static class Program
{
    public static int Main(string[] args)
    {
        SensorMemory memory = SensorMemory.Load(args[0]);
        Stream input = Console.OpenStandardInput(), output = Console.OpenStandardOutput();
        while (true)
        {
            int start = input.ReadByte();
            if (start < 0) return 0;
            if (start != 0xFE) continue;
            byte[] head = ReadExactly(input, 4);
            if (head == null) return 0;
            int command = head[0], address = head[1] << 8 | head[2], count = head[3];
            bool write = command == 0x41 || command == 0x43;
            if (!write && command != 0x44 && command != 0x46) continue;
            byte[] rest = ReadExactly(input, (write ? count : 0) + 2);
            if (rest == null) return 0;
            var packet = new byte[5 + rest.Length];
            packet[0] = 0xFE;
            Array.Copy(head, 0, packet, 1, 4);
            Array.Copy(rest, 0, packet, 5, rest.Length);
            int length = packet.Length - 2;
            if (Crc16(packet, length) != (packet[length] | packet[length + 1] << 8)) continue;

            byte[] answer;
            if (write)
            {
                memory.Write(command == 0x43, address, packet, 5, count);
                answer = new byte[] { 0xFE, (byte)command, 0 };
            }
            else
            {
                answer = new byte[count + 5];
                answer[0] = 0xFE;
                answer[1] = (byte)command;
                answer[2] = (byte)count;
                Array.Copy(memory.Read(command == 0x46, address, count), 0, answer, 3, count);
                int crc = Crc16(answer, count + 3);
                answer[count + 3] = (byte)crc;
                answer[count + 4] = (byte)(crc >> 8);
            }
            output.Write(answer, 0, answer.Length);
            output.Flush();
        }
    }

    static byte[] ReadExactly(Stream input, int count)
    {
        var data = new byte[count];
        for (int done = 0, n; done < count; done += n)
            if ((n = input.Read(data, done, count - done)) <= 0) return null;
        return data;
    }

    // CRC-16 with initial value 0xFFFF and reflected polynomial 0xA001, as UARTInterface computes it.
    static int Crc16(byte[] data, int count)
    {
        int crc = 0xFFFF;
        for (int i = 0; i < count; i++)
        {
            crc ^= data[i];
            for (int bit = 0; bit < 8; bit++)
                crc = (crc & 1) != 0 ? crc >> 1 ^ 0xA001 : crc >> 1;
        }
        return crc;
    }
}
