/*
 * A List<JobSite> under its own name; it adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class JobSiteList : List<JobSite>
    {
    }
}
