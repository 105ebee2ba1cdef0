/*
 * Attribute carrying a description of a long operation, given to its constructor and settable
 * afterwards.
 */
using System;

namespace Interfaces
{
    public class LongOperationAttribute1 : Attribute
    {
        public string OperationDescription { get; set; }

        public LongOperationAttribute1(string operationDescription)
        {
            OperationDescription = operationDescription;
        }
    }
}
