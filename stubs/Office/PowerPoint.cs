// Stand-in for PowerPoint (Microsoft.Office.Interop.PowerPoint): there is no Office and no COM
// here. It keeps the presentations, slides, shapes, texts and effects it is told and writes on
// the console, one line each, what a user of PowerPoint would see happen. It writes no files.
using System;
using System.Collections.Generic;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.PowerPoint
{
    public enum PpSaveAsFileType { ppSaveAsPresentation = 1 }
    public enum PpSlideLayout { ppLayoutBlank = 12 }
    public enum MsoAnimEffect { msoAnimEffectPathStairsDown, msoAnimEffectPathHorizontalFigure8, msoAnimEffectPathSwoosh }
    public enum MsoAnimateByLevel { msoAnimateLevelNone = 0 }
    public enum MsoAnimTriggerType { msoAnimTriggerOnShapeClick = 1 }

    public class Application
    {
        public Application() { Console.WriteLine("PowerPoint: started"); }

        public Presentations Presentations { get; } = new Presentations();

        public void Activate() { Console.WriteLine("PowerPoint: activated"); }

        public void Quit() { Console.WriteLine("PowerPoint: closed"); }
    }

    public class ApplicationClass : Application { }

    public class Presentations
    {
        private readonly List<Presentation> items = new List<Presentation>();

        public int Count { get { return items.Count; } }
        public Presentation this[object index] { get { return items[Convert.ToInt32(index) - 1]; } }

        /// <summary>
        /// withWindow is ignored here; no window opens either way.
        /// </summary>
        public Presentation Add(MsoTriState withWindow)
        {
            var presentation = new Presentation("Presentazione" + (items.Count + 1));
            items.Add(presentation);
            Console.WriteLine("PowerPoint: presentation " + presentation.Name + " added");
            return presentation;
        }
    }

    public class Presentation
    {
        internal readonly string Name;

        internal Presentation(string name)
        {
            Name = name;
            SlideShowSettings = new SlideShowSettings(this);
        }

        public Slides Slides { get; } = new Slides();
        public SlideShowSettings SlideShowSettings { get; }

        /// <summary>
        /// fileFormat and embedTrueTypeFonts are ignored.
        /// </summary>
        public void SaveAs(string fileName, PpSaveAsFileType fileFormat, MsoTriState embedTrueTypeFonts)
        {
            Console.WriteLine("PowerPoint: presentation " + Name + " saved as " + fileName);
        }
    }

    public class SlideShowSettings
    {
        private readonly Presentation presentation;

        internal SlideShowSettings(Presentation presentation) { this.presentation = presentation; }

        public void Run()
        {
            Console.WriteLine("PowerPoint: slide show of " + presentation.Name + ", " + presentation.Slides.Count + " slides");
            foreach (Slide slide in presentation.Slides.Items)
                foreach (Shape shape in slide.Shapes.Items)
                    Console.WriteLine("PowerPoint: " + slide + " shows " + shape.Type + " \"" + shape.TextFrame.TextRange.Text + "\"" + (shape.Effect == null ? "" : ", " + shape.Effect));
        }
    }

    public class Slides
    {
        internal readonly List<Slide> Items = new List<Slide>();

        public int Count { get { return Items.Count; } }

        public Slide Add(int index, PpSlideLayout layout)
        {
            // The slide keeps the number it was added at, so a slide inserted before it later
            // leaves its name unchanged, while PowerPoint renumbers SlideIndex.
            var slide = new Slide(index);
            Items.Insert(index - 1, slide);
            Console.WriteLine("PowerPoint: slide added at " + index + ", " + layout);
            return slide;
        }
    }

    public class Slide
    {
        private readonly int number;

        internal Slide(int number) { this.number = number; }

        public Shapes Shapes { get; } = new Shapes();
        public TimeLine TimeLine { get; } = new TimeLine();

        public override string ToString() { return "Slide " + number; }
    }

    public class Shapes
    {
        internal readonly List<Shape> Items = new List<Shape>();

        public Shape AddShape(MsoAutoShapeType type, float left, float top, float width, float height)
        {
            var shape = new Shape(type);
            Items.Add(shape);
            Console.WriteLine("PowerPoint: " + type + " added at " + left + ", " + top + ", " + width + " x " + height);
            return shape;
        }
    }

    public class Shape
    {
        internal readonly MsoAutoShapeType Type;
        internal string Effect;

        internal Shape(MsoAutoShapeType type) { Type = type; }

        public TextFrame TextFrame { get; } = new TextFrame();
    }

    public class TextFrame
    {
        public TextRange TextRange { get; } = new TextRange();
    }

    public class TextRange
    {
        private string text = "";

        public string Text
        {
            get { return text; }
            set { text = value; Console.WriteLine("PowerPoint: text \"" + value + "\""); }
        }
    }

    public class TimeLine
    {
        public Sequences InteractiveSequences { get; } = new Sequences();
    }

    public class Sequences
    {
        private readonly List<Sequence> items = new List<Sequence>();

        public Sequence Add(int index)
        {
            var sequence = new Sequence();
            items.Insert(index - 1, sequence);
            return sequence;
        }
    }

    public class Sequence
    {
        /// <summary>
        /// level and index are ignored, and each call replaces the shape's single Effect, so only
        /// the last effect added shows in Run, where PowerPoint keeps every effect in the sequence.
        /// </summary>
        public void AddEffect(Shape shape, MsoAnimEffect effectId, MsoAnimateByLevel level, MsoAnimTriggerType trigger, int index)
        {
            shape.Effect = effectId + " " + trigger;
            Console.WriteLine("PowerPoint: " + shape.Type + " \"" + shape.TextFrame.TextRange.Text + "\" gets " + shape.Effect);
        }
    }
}
