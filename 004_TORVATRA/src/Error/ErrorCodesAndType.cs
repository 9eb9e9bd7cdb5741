/*
 * Bundles a MajorCode, MinorCode and ProcessType so that error constructors can take one argument;
 * the values are fixed at construction.
 */
namespace TORVATRA.Error
{
    public class ErrorCodesAndType
    {
        public ErrorCodesAndType(MajorCode major, MinorCode minor, ProcessType process)
        {
            this.Major = major;
            this.Minor = minor;
            this.Process = process;
        }

        public MajorCode Major { get; private set; }
        public MinorCode Minor { get; private set; }
        public ProcessType Process { get; private set; }
    }
}
