/*
 * Holds an instruction string, a count and an assembly ID as three independent settable values
 * that start as null, 0 and 0 and are never validated.
 */
namespace ZALDETIA.SchedulerNET
{  
    public class InstructionValue
    {
        private string m_sInstructionValue;        
        private int m_Count;
        private int m_iAssemblyID;      
        
        public InstructionValue()
        {
        }

        public string InstValue
        {
            get { return m_sInstructionValue; }
            set { m_sInstructionValue = value; }
        }

        public int Count
        {
            get { return m_Count; }
            set { m_Count = value; }
        }

        public int AssemblyID
        {
            get { return m_iAssemblyID; }
            set{ m_iAssemblyID = value; }
        }       
        
    }
}
