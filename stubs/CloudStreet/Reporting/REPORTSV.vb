' Stand-in for the outside reporting framework (CloudStreet.Reporting), see README.
Namespace CloudStreet.Reporting
End Namespace
