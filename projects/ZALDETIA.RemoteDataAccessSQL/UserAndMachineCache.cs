using System.Collections.Concurrent;

namespace ZALDETIA.RemoteDataAccessSQL
{
    /// <summary>The sessions the server sinks have looked up, by token, so each token is read from the database once.</summary>
    public class UserAndMachineCache
    {
        private readonly ConcurrentDictionary<long, UserAndMachineWithEncKey> m_dicEntries = new ConcurrentDictionary<long, UserAndMachineWithEncKey>();

        /// <summary>The session of the token; null when it is not cached.</summary>
        public UserAndMachineWithEncKey GetEntry(long tokenID)
        {
            UserAndMachineWithEncKey entry;
            return m_dicEntries.TryGetValue(tokenID, out entry) ? entry : null;
        }

        public void AddEntry(UserAndMachineWithEncKey entry, long tokenID)
        {
            m_dicEntries[tokenID] = entry;
        }
    }
}
