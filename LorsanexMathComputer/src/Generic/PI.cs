/*
 * Number token fixed at Math.PI, shown as π.
 */
using System;

namespace Lorsanex.MathComputer.Generic
{
    public class PI:Number
    {
        public PI()
            :base(Math.PI)
        { }

        public override string Text
        {
            get { return "π"; }
        }
    }
}
