// Stand-in for the USB2IIC COM driver and one USB-to-I2C bridge (a host program and a device that
// are not here). It holds only what BridgeI calls. The bridge carries one sensor, played from the
// image file named by the environment variable SENSOR_IMAGE (see ../Sensor/SensorMemory.cs): after
// InitUSB2IIC the bridge connects while that file exists and disconnects while it does not.
// Frames are BridgeI's: &H10+n / &H30+n writes n bytes to RAM / EEPROM, &H20+n / &H40+n reads n
// bytes (n = 0 means 16), then the address high byte first, the data and the additive checksum.
namespace USB2IIC
{
    using System;
    using System.IO;
    using System.Linq;
    using System.Runtime.InteropServices;
    using System.Threading;

    public delegate void IUSB2IICcomEvents_BridgeConnectedEventHandler(string BridgeID, string DeviceID);

    public delegate void IUSB2IICcomEvents_BridgeDisconnectedEventHandler(string BridgeID);

    [CoClass(typeof(USB2IICcom_EXEClass))]
    public interface USB2IICcom_EXE
    {
        /// <summary>
        /// Unlike the driver's own event interface, which also has TransferFinished and
        /// TransferError, this stub declares only BridgeConnected and BridgeDisconnected, so code
        /// that subscribes to the other two cannot be built or run against it.
        /// </summary>
        event IUSB2IICcomEvents_BridgeConnectedEventHandler BridgeConnected;
        event IUSB2IICcomEvents_BridgeDisconnectedEventHandler BridgeDisconnected;
        void InitUSB2IIC(int ProcessID);
        object GetBridgeVersion(string BridgeID, out object Version);
        void AbortTransfer();
        object SetPower(string BridgeID, int Power);
        object SetSpeed(string BridgeID, int Speed);
        object ResetBridge(string BridgeID);
        object SendIICdata(string BridgeID, int DeviceAddress, object Data);
        int ReadIICdata(string BridgeID, int DeviceAddress, int DataLen, out object DataIn);
        string GetStatusMsg(int MsgCode);
    }

    public class USB2IICcom_EXEClass : USB2IICcom_EXE
    {
        public const string BridgeID = "USB2IIC-STAND-IN";
        const int Success = 34, NoBridge = 1, NoAcknowledge = 2, NoAnswer = 3;

        SensorMemory sensor;
        byte[] answer;

        public event IUSB2IICcomEvents_BridgeConnectedEventHandler BridgeConnected;
        public event IUSB2IICcomEvents_BridgeDisconnectedEventHandler BridgeDisconnected;

        public void InitUSB2IIC(int ProcessID)
        {
            string image = Environment.GetEnvironmentVariable("SENSOR_IMAGE");
            if (string.IsNullOrEmpty(image)) return;
            var watcher = new Thread(() =>
            {
                while (true)
                {
                    bool present = File.Exists(image);
                    if (present && sensor == null)
                    {
                        sensor = SensorMemory.Load(image);
                        BridgeConnected?.Invoke(BridgeID, "");
                    }
                    else if (!present && sensor != null)
                    {
                        sensor = null;
                        BridgeDisconnected?.Invoke(BridgeID);
                    }
                    Thread.Sleep(100);
                }
            });
            watcher.IsBackground = true;
            watcher.Start();
        }

        public object GetBridgeVersion(string BridgeID, out object Version)
        {
            Version = "1.0 (stand-in)";
            return Status(BridgeID, 0x7F, sensor);
        }

        public void AbortTransfer() { }

        public object SetPower(string BridgeID, int Power) => Status(BridgeID, 0x7F, sensor);

        public object SetSpeed(string BridgeID, int Speed) => Status(BridgeID, 0x7F, sensor);

        public object ResetBridge(string BridgeID) => Status(BridgeID, 0x7F, sensor);

        public object SendIICdata(string BridgeID, int DeviceAddress, object Data)
        {
            SensorMemory memory = sensor;
            int status = Status(BridgeID, DeviceAddress, memory);
            if (status != Success) return status;
            var frame = (byte[])Data;
            answer = null;
            if (frame.Length < 4 || Sum(frame, frame.Length - 1) != frame[frame.Length - 1]) return Success;
            int command = frame[0] & 0xF0, count = frame[0] & 0x0F, address = frame[1] << 8 | frame[2];
            bool eeprom = command == 0x30 || command == 0x40;
            if (command == 0x10 || command == 0x30)
            {
                memory.Write(eeprom, address, frame, 3, frame.Length - 4);
                answer = new byte[] { (byte)(command + 1), 0, (byte)(command + 1) };
            }
            else if (command == 0x20 || command == 0x40)
            {
                byte[] data = memory.Read(eeprom, address, count == 0 ? 16 : count);
                answer = new[] { (byte)(command + 1) }.Concat(data).Concat(new byte[1]).ToArray();
                answer[answer.Length - 1] = Sum(answer, answer.Length - 1);
            }
            return Success;
        }

        public int ReadIICdata(string BridgeID, int DeviceAddress, int DataLen, out object DataIn)
        {
            DataIn = answer;
            int status = Status(BridgeID, DeviceAddress, sensor);
            return status != Success || answer != null ? status : NoAnswer;
        }

        public string GetStatusMsg(int MsgCode)
        {
            switch (MsgCode)
            {
                case Success: return "Success";
                case NoBridge: return "No bridge with that ID is connected";
                case NoAcknowledge: return "No device answers at that address";
                case NoAnswer: return "The device has no answer to read";
                default: return "Unknown status " + MsgCode;
            }
        }

        static int Status(string id, int device, SensorMemory memory)
        {
            if (id != BridgeID || memory == null) return NoBridge;
            return device == 0x7F || device == memory.Eeprom[0] ? Success : NoAcknowledge;
        }

        static byte Sum(byte[] bytes, int count)
        {
            int total = 0;
            for (int i = 0; i < count; i++) total += bytes[i];
            return (byte)total;
        }
    }
}
