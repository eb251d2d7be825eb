/*
 * Timing helpers plus loops over the drawing's element collection. Tick stores a start time and
 * Tock returns the seconds elapsed since then. Most Test methods call Tick just before a repeated
 * loop over ADRAW.Objects or ADRAW.qq, so a caller can read Tock afterwards. TestMyIndex instead
 * checks that each element's MyIndex matches its position in enumeration order.
 */
using ClassLibrary1;
using Microsoft.VisualBasic;

namespace Zenrara
{
    static class ModuleTickTock
    {
        /// <summary>
        /// Start mark shared by Tick and Tock. A Tock before any Tick measures from zero and so
        /// returns the Timer value itself.
        /// </summary>
        private static double Timer0;
        public static void Tick()
        {
            Timer0 = DateAndTime.Timer;
        }
        public static double Tock()
        {
            // DateAndTime.Timer counts seconds since midnight, with fractions, so the difference
            // is elapsed seconds.
            return DateAndTime.Timer - Timer0;
        }
        public static void Test1()
        {
            int j = 0;
            Tick();
            for (int i = 1; i <= 10; i++)
            {
                for (int o = 1; o <= ADRAW.Objects.Count; o++)
                {
                    j += ADRAW.Objects[o].Incoming;
                }
            }
        }
        public static void Test2()
        {
            int k = 0;
            Tick();
            for (int i = 1; i <= 1000; i++)
            {
                foreach (PDElement o in ADRAW.Objects)
                {
                    k += o.Incoming;
                }
            }
        }

        public static void Test3()
        {
            int count = ADRAW.Objects.Count;
            // The array gets one extra slot so it can be indexed 1..count, like the collection.
            // Slot 0 stays null.
            PDElement[] o = new PDElement[count + 1];
            for (int i = 1; i <= count; i++)
            {
                o[i] = ADRAW.Objects[i];
            }
            int k = 0;
            Tick();
            for (int i = 1; i <= 1000; i++)
            {
                for (int j = 1; j <= count; j++)
                {
                    k += o[j].Incoming;
                }
            }
        }
        public static void TestMyIndex()
        {
            int i = 0;
            foreach (PDElement o in ADRAW.Objects)
            {
                i += 1;
                // Positions count from 1, so the first element must have MyIndex 1. Every mismatch
                // shows its own message box.
                if (o.MyIndex != i)
                {
                    System.Windows.Forms.MessageBox.Show("MyIndex is wrong");
                }
            }
        }
        public static void TestOpEquals()
        {
            PDElement tmp = new PDElement();
            Tick();
            for (int j = 1; j <= 5000; j++)
            {
                for (int i = 1; i <= ADRAW.NObjects; i++)
                {
                    tmp.OpEquals(ADRAW.qq[i]);
                }
            }
        }

    }//end modulu
}
