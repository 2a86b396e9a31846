using System;

namespace Lorsanex.MathComputer.Generic
{
    public class Random : Number
    {
        public Random()
            : base(0)
        { }

        /// <summary>
        /// Every read draws a new number in [0, 1). A value passed to the base or set is never
        /// returned.
        /// </summary>
        public override double Value
        {
            get
            {
                return random.NextDouble();
            }
        }

        // One generator for every read: new ones made in quick succession share a clock seed.
        static readonly System.Random random = new System.Random();

        public override string Text
        {
            get { return "Rnd"; }
        }
    }
}
