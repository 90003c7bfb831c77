/*
 * Pairs a project id with a ghosted flag, both plain read-write properties with no validation.
 */
namespace ZALVINOR.PressReleaseTables
{
    public class SubscribedProject
    {
        private string _projectId;
        private bool _ghosted;

        public string ProjectId
        {
            get { return _projectId; }
            set { _projectId = value; }
        }

        public bool Ghosted
        {
            get { return _ghosted; }
            set { _ghosted = value; }
        }
    }
}
