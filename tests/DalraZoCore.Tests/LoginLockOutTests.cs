using DalraZo.Core;
using Xunit;

namespace DalraZoCore.Tests
{
    public class LoginLockOutTests
    {
        [Fact]
        public void TenFailedLoginsInFiveMinutesSuspendTheUser()
        {
            var manager = new clsFailedLoginAttemptManager();
            for (int i = 0; i < 10; i++)
            {
                Assert.False(manager.IsUserSuspended("farmer"));
                manager.AddFailedUserLoginAttempt("farmer");
            }

            Assert.True(manager.IsUserSuspended("farmer"));
            Assert.False(manager.IsUserSuspended("other"));
        }

        [Fact]
        public void NineFailedLoginsDoNotSuspendTheUser()
        {
            var manager = new clsFailedLoginAttemptManager();
            for (int i = 0; i < 9; i++)
            {
                manager.AddFailedUserLoginAttempt("farmer");
            }

            Assert.False(manager.IsUserSuspended("farmer"));
        }
    }
}
