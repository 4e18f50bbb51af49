' Stand-in for System.Data.OleDb's Excel providers (see README): written under the stand-ins issue.
