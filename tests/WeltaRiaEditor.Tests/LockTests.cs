/*
 * Checks the locks LockHelper builds. One is a detail lock over a rule list's rules, with one
 * ordered record per rule that follows the lock's ID. The others are limitation value locks, which
 * some limitation types do not get.
 */
using System;
using System.Collections.Generic;
using Xunit;

namespace WeltaRiaEditor.Tests
{
    public class LockTests
    {
        private static readonly Guid User = Guid.NewGuid();

        [Fact]
        public void ARuleDetailLockCoversEachRuleInOrderAndTakesTheIDTheDataAccessGives()
        {
            // Rules 42 and 7 get records in the order given, numbered from 1, and each appears
            // with an empty GUID in the delimited form.
            Lock ruleLock = LockHelper.CreateDetailLockForRules(User, "ann", 12, new List<int> { 42, 7 });

            Assert.Equal(LockTypes.SimpleRuleListRulesDetailLock, ruleLock.Type);
            Assert.Equal(12, ruleLock.RuleListID);
            Assert.Equal(new[] { 1, 2 }, ruleLock.LockToRecords.ConvertAll(r => r.Order));
            Assert.Equal("42:" + Guid.Empty + ";7:" + Guid.Empty, ruleLock.LockToRecords.DelimitatedString());

            // TryAcquireLock sets the ID AddLock returns: every record then points at the lock.
            ruleLock.ID = 99;
            // Setting the lock's ID after it is created is enough for every record to report that
            // ID.
            Assert.All(ruleLock.LockToRecords, r => Assert.Equal(99, r.LockID));
        }

        [Fact]
        public void NoRulesGiveNoLockAndALimitationTypeWithoutALockGivesNone()
        {
            Assert.Null(LockHelper.CreateDetailLockForRules(User, "ann", 12, new List<int>()));
            Assert.Equal(LockTypes.WindowSetLimitationValuesLock, LockHelper.CreateLimitationValuesLock(WeltaRia.LimitationTypes.WindowSet, User, "ann").Type);
            Assert.Null(LockHelper.CreateLimitationValuesLock(WeltaRia.LimitationTypes.accessory, User, "ann"));
        }
    }
}
