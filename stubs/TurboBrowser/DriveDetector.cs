// Stand-in for Dolinay.DriveDetector, which on Windows reports drives plugged in or removed. Here
// it watches this machine's mounted drives once a second and raises DeviceArrived or DeviceRemoved
// for each drive that appears or goes.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace Dolinay
{
    public class DriveDetectorEventArgs : EventArgs
    {
        public string Drive;
        public bool Cancel;
        public bool HookQueryRemove;
    }

    public delegate void DriveDetectorEventHandler(object sender, DriveDetectorEventArgs e);

    public class DriveDetector
    {
        public event DriveDetectorEventHandler DeviceArrived;
        public event DriveDetectorEventHandler DeviceRemoved;
        public event DriveDetectorEventHandler QueryRemove;

        HashSet<string> drives = Mounted();
        readonly Timer timer = new Timer { Interval = 1000 };

        public DriveDetector()
        {
            timer.Tick += delegate { Check(); };
            timer.Start();
        }

        static HashSet<string> Mounted()
        {
            return new HashSet<string>(DriveInfo.GetDrives().Select(d => d.Name));
        }

        void Check()
        {
            HashSet<string> now = Mounted();
            foreach (string drive in now.Except(drives))
                DeviceArrived?.Invoke(this, new DriveDetectorEventArgs { Drive = drive });
            foreach (string drive in drives.Except(now))
                DeviceRemoved?.Invoke(this, new DriveDetectorEventArgs { Drive = drive });
            drives = now;
        }
    }
}
