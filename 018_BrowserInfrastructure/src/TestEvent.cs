/*
 * Prism event with a string payload, declared for testing.
 */
using Microsoft.Practices.Prism.Events;
using Models;

namespace Browser.Infrastructure
{
	public class TestEvent : CompositePresentationEvent<string>
	{
	}
}
