// Stand-in for the Office shared types (Microsoft.Office.Core): there is no Office here.
// It keeps what it is told and writes on the console, one line each, what a user would see.
using System;

namespace Microsoft.Office.Core
{
    /// <summary>
    /// MsoTriState has only two members here, while Office's also has msoCTrue, msoTriStateToggle
    /// and msoTriStateMixed.
    /// </summary>
    public enum MsoTriState { msoTrue = -1, msoFalse = 0 }

    public enum MsoAnimationType
    {
        msoAnimationIdle = 1, msoAnimationGreeting = 2, msoAnimationGoodbye = 3,
        msoAnimationBeginSpeaking = 4, msoAnimationGetAttentionMajor = 11,
        msoAnimationSearching = 13, msoAnimationThinking = 24
    }

    public enum MsoBalloonType { msoBalloonTypeButtons = 0, msoBalloonTypeBullets = 1 }
    public enum MsoIconType { msoIconNone = 0, msoIconTip = 3 }
    public enum MsoButtonSetType { msoButtonSetNone = 0, msoButtonSetOK = 1 }
    public enum MsoAutoShapeType { msoShapeRectangle = 1, msoShapeRightTriangle = 8, msoShapeCube = 14 }

    public class Assistant
    {
        private bool visible, on;
        private MsoAnimationType animation = MsoAnimationType.msoAnimationIdle;

        public bool Visible
        {
            get { return visible; }
            set { visible = value; Console.WriteLine("Assistant: " + (value ? "visible" : "hidden")); }
        }

        public bool On
        {
            get { return on; }
            set { on = value; Console.WriteLine("Assistant: " + (value ? "on" : "off")); }
        }

        public MsoAnimationType Animation
        {
            get { return animation; }
            set { animation = value; Console.WriteLine("Assistant: animation " + value); }
        }

        public void Move(int xLeft, int yTop)
        {
            Console.WriteLine("Assistant: moved to " + xLeft + ", " + yTop);
        }

        public Balloon NewBalloon { get { return new Balloon(); } }
    }

    public class Balloon
    {
        public MsoBalloonType BalloonType { get; set; }
        public MsoIconType Icon { get; set; }
        public MsoButtonSetType Button { get; set; }
        public string Heading { get; set; }
        public BalloonLabels Labels { get; } = new BalloonLabels();

        /// <summary>
        /// Show returns nothing here and waits for no click, while in Office it returns the balloon
        /// button the user chose.
        /// </summary>
        public void Show()
        {
            Console.WriteLine("Balloon: " + Heading + " (" + BalloonType + ", " + Icon + ", " + Button + ")");
            foreach (BalloonLabel label in Labels.Items)
                if (!string.IsNullOrEmpty(label.Text))
                    Console.WriteLine("Balloon: - " + label.Text);
        }
    }

    public class BalloonLabels
    {
        // A balloon has five labels, numbered from 1.
        internal readonly BalloonLabel[] Items = { new BalloonLabel(), new BalloonLabel(), new BalloonLabel(), new BalloonLabel(), new BalloonLabel() };

        public object this[object index] { get { return Items[Convert.ToInt32(index) - 1]; } }
    }

    public class BalloonLabel
    {
        public string Text { get; set; }
    }
}
